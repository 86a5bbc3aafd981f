Option Compare Text

Imports System.Data.OleDb
Imports System.Deployment.Application
Imports System.Management
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Text.Json


Partial Module Funciones

    ' Toda la funcionalidad de trabajar con el ACCESS
    Public Sub Fun_Cargar_Tabla(Ac_Almacenador As Object, Tipo_Conexion As String)

        ' The SQL comes from the shared Instruccion, which the caller must set first. Any
        ' Tipo_Conexion other than "Datos" reads the Registros database.
        Dim Adaptador As OleDbDataAdapter = New OleDbDataAdapter()

        'Evaluo si es conexion con la BD Datos o Registros
        If Tipo_Conexion = "Datos" Then
            Adaptador = New OleDbDataAdapter(Instruccion, Conexion_Datos)

        Else
            Adaptador = New OleDbDataAdapter(Instruccion, Conexion_Registros)

        End If

        Dim Tabla As System.Data.DataTable = New DataTable
        Adaptador.Fill(Tabla)

        ' Ac_Almacenador is late-bound, but it must be a DataGridView (every caller passes one): its
        ' rows take their height from Fun_Alto_Filas.
        Ac_Almacenador.DataSource = Nothing
        Fun_Alto_Filas(Ac_Almacenador)
        Ac_Almacenador.DataSource = Tabla

        ' Instruccion is cleared after loading so the next caller cannot run a stale query by
        ' accident.
        Instruccion = ""
        Adaptador.Dispose()
        Tabla.Dispose()

    End Sub

    ' La fila no crece con la letra de sus celdas (queda en 22 px, los de 8,25 pt) y Mono no pinta el texto que no
    ' cabe en ella: las filas que se agreguen toman el alto que WinForms da a una letra, su alto mas 9.
    Public Sub Fun_Alto_Filas(Grilla As DataGridView)
        Grilla.RowTemplate.Height = Math.Max(Grilla.RowTemplate.Height, Grilla.DefaultCellStyle.Font.Height + 9)
    End Sub

    Public Sub Fun_Cargar_Dato_Unico(Ac_Almacenador As Object, Tipo_Conexion As String, Nulo As String)

        Dim Adaptador As New System.Data.OleDb.OleDbDataAdapter

        'Evaluo si es conexion con la BD Datos o Registros
        If Tipo_Conexion = "Datos" Then
            Adaptador = New OleDbDataAdapter(Instruccion, Conexion_Datos)

        Else
            Adaptador = New OleDbDataAdapter(Instruccion, Conexion_Registros)

        End If

        Dim Tabla As System.Data.DataTable = New DataTable
        Adaptador.Fill(Tabla)

        ' ToString of a NULL cell is "", so an empty result and a NULL first cell both show Nulo.
        ' For example, SELECT MAX(x) on an empty table returns one NULL row and displays Nulo.
        If Tabla.Rows.Count > 0 Then
            If Tabla.Rows(0)(0).ToString = "" Then
                Ac_Almacenador.Text = Nulo
            Else
                Ac_Almacenador.Text = Tabla.Rows(0)(0).ToString
            End If
        Else
            Ac_Almacenador.Text = Nulo
        End If

        Instruccion = ""
        Adaptador.Dispose()
        Tabla.Dispose()

    End Sub

    Public Sub Fun_Cargar_Combo_Box(Ac_Almacenador As Object, Tipo_Conexion As String, Mostrar As String)

        Dim Adaptador As New System.Data.OleDb.OleDbDataAdapter

        'Evaluo si es conexion con la BD Datos o Registros
        If Tipo_Conexion = "Datos" Then
            Adaptador = New OleDbDataAdapter(Instruccion, Conexion_Datos)

        Else
            Adaptador = New OleDbDataAdapter(Instruccion, Conexion_Registros)

        End If

        Dim Tabla As System.Data.DataTable = New DataTable
        Adaptador.Fill(Tabla)

        Ac_Almacenador.DataSource = Nothing
        Ac_Almacenador.DataSource = Tabla
        ' Mostrar must name a column of the query result. ResetText leaves the combo showing no
        ' text after binding, and nothing selected.
        Ac_Almacenador.DisplayMember = Mostrar
        Ac_Almacenador.ResetText()
        Ac_Almacenador.SelectedIndex = -1

        Instruccion = ""

    End Sub

    ''' <summary>
    ''' Dato is the SQL column and Busqueda is the grid column holding the key. Respuesta(0) becomes
    ''' 1 after deleting and 0 when the user declines. It is left unchanged when the grid has no
    ''' rows.
    ''' </summary>
    Public Sub Fun_Eliminar_Dato(Lugar As DataGridView, Dato As String, Tabla As String, Busqueda As String, Tipo_Conexion As String, Optional Mensaje As String = "¿Esta seguro que desea eliminar el item seleccionado?", Optional Comillas As String = "Si")
        Lugar.Focus()
        'Evaluo que sea un numero mayor de registros
        If Lugar.Rows.Count > 0 Then
            'Tomo el dato que se va a eliminar
            Dim Registro As String = Lugar.Rows(Lugar.CurrentRow.Index).Cells(Busqueda).Value
            'Pregunto si realmente se quiere elminar un Dato o no
            If MsgBox(Mensaje, vbInformation + vbYesNo, Nombre_Empresa) = vbYes Then
                'Inicito la conexion con el comando
                Comando.CommandType = CommandType.Text
                'Evaluo a cual base de datos hay que acceder, si a Datos o Registros
                If Tipo_Conexion = "Datos" Then
                    Comando.Connection = Conexion_Datos
                Else
                    Comando.Connection = Conexion_Registros
                End If
                ' Dato and Tabla are concatenated into the SQL, so they must come from code. The
                ' key value goes through the ? placeholder. OleDb binds by position, so the name
                ' "@Registro" is not matched against the SQL.
                Instruccion = "DELETE " & Dato & "  FROM " & Tabla
                Comando.Parameters.Clear()
                ' Both branches build the same WHERE. With "Si" the key is bound as a String.
                ' Otherwise the raw cell value keeps its own type, which suits numeric keys.
                If Comillas = "Si" Then
                    Instruccion = Instruccion & " WHERE " & Dato & " = ? "
                    Comando.Parameters.AddWithValue("@Registro", Registro)
                Else
                    Instruccion = Instruccion & " WHERE " & Dato & " = ? "
                    Comando.Parameters.AddWithValue("@Registro", Lugar.Rows(Lugar.CurrentRow.Index).Cells(Busqueda).Value)
                End If
                Comando.CommandText = Instruccion 'Asigno el comando enviado
                Comando.ExecuteNonQuery() 'Ejecuto el comando
                Comando.Parameters.Clear()
                Respuesta(0) = 1
            Else
                Respuesta(0) = 0
            End If
        End If

    End Sub

    Public Sub Fun_Ejecutar_Consulta(Tipo_Conexion As String)

        'Inicito la conexion con el comando
        Comando.CommandType = CommandType.Text

        'Evaluo a cual base de datos hay que acceder, si a Datos o Registros
        If Tipo_Conexion = "Datos" Then
            Comando.Connection = Conexion_Datos
        ElseIf Tipo_Conexion = "Registros" Then
            Comando.Connection = Conexion_Registros
        ElseIf Tipo_Conexion = "Configuracion" Then
            Comando.Connection = Conexion_Configuracion
        End If

        ' Idempotencia: si una instruccion estructural (CREATE TABLE / CREATE INDEX /
        ' ALTER TABLE ADD COLUMN / ADD CONSTRAINT) ya fue aplicada, se tolera el
        ' error de objeto ya existente; cualquier otro error sigue siendo critico.
        Comando.CommandText = Instruccion
        ' The check reads the SQL text before it runs. Only structural statements let a
        ' duplicate-object error pass, so a schema script can be run again. Errors from INSERT,
        ' UPDATE or DELETE still propagate.
        Dim esNoCritica As Boolean = EsInstruccionIdempotente(Instruccion)
        Try
            Comando.ExecuteNonQuery()
        Catch ex As OleDbException
            If esNoCritica AndAlso EsErrorDuplicado(ex) Then
                ' Ya existe (tabla/columna/indice): se sigue normal.
            Else
                Throw
            End If
        End Try

        ' --- Replicación de dual-write a SQLite (aditivo) ---
        Try
            ' This is reached only after Access succeeded or a duplicate error was tolerated. Any
            ' exception from replication is swallowed, so the Access result alone decides whether
            ' the call fails.
            DualWriteService.Instance.ReplicateToSQLite(Instruccion, Tipo_Conexion)
        Catch
            ' La replicación nunca debe romper la escritura a Access
        End Try

        ' Comando is disposed, but the same module-level object is reused by later calls. They
        ' reassign Connection and CommandText before executing.
        Instruccion = Nothing
        Comando.Dispose()

    End Sub

    ''' <summary>
    ''' Detecta si una instruccion SQL es estructural y debe tolerar errores
    ''' por elementos ya existente (tabla, columna, indice). Estas son las unicas
    ''' sentencias que aceptamos como seguras de re-ejecutar.
    ''' </summary>
    Private Function EsInstruccionIdempotente(sql As String) As Boolean
        If String.IsNullOrEmpty(sql) Then Return False
        Dim s As String = sql.Trim().ToUpper()
        ' AndAlso binds tighter than OrElse, so this reads as (ALTER TABLE and ADD COLUMN) or
        ' (ALTER TABLE and ADD CONSTRAINT) or a CREATE prefix. For example, "create index ix on
        ' T(a)" gives True and "INSERT INTO T ..." gives False. ToUpper makes the match
        ' case-insensitive, since Contains and StartsWith ignore Option Compare Text.
        Return s.Contains("ALTER TABLE") AndAlso s.Contains("ADD COLUMN") OrElse
               s.Contains("ALTER TABLE") AndAlso s.Contains("ADD CONSTRAINT") OrElse
               s.StartsWith("CREATE TABLE") OrElse
               s.StartsWith("CREATE INDEX") OrElse
               s.StartsWith("CREATE UNIQUE INDEX")
    End Function

    ''' <summary>
    ''' Detecta el caso de objeto ya existente en Access (tabla, indice o campo)
    ''' por el texto del mensaje o por codigos de error conocidos.
    ''' </summary>
    Private Function EsErrorDuplicado(ex As OleDbException) As Boolean
        If ex Is Nothing Then Return False
        ' The message is lowercased and matched in Spanish or English. Either text match or one of
        ' the two error codes counts as an already-existing object.
        Dim msg As String = If(ex.Message, "").ToLower()
        Return msg.Contains("ya existe") OrElse
               msg.Contains("already exists") OrElse
               ex.ErrorCode = &H80040E23 OrElse
               ex.ErrorCode = &H80040E17
    End Function

    Public Function Fun_Verificar_Consulta(Tipo_Conexion As String) As Integer

        'Inicito la conexion con el comando
        Comando.CommandType = CommandType.Text

        'Evaluo a cual base de datos hay que acceder, si a Datos o Registros
        If Tipo_Conexion = "Datos" Then
            Comando.Connection = Conexion_Datos
        Else
            Comando.Connection = Conexion_Registros
        End If

        Comando.CommandText = Instruccion 'Asigno el comando enviado
        ' ExecuteScalar returns Nothing when there are no rows, and Convert.ToInt32 turns that
        ' into 0. Instruccion is not cleared here.
        Return Convert.ToInt32(Comando.ExecuteScalar) ' Se toma el primer dato que arroje la consulta

    End Function

    Public Function Fun_Cargar_Vector(Tipo_Conexion As String, Optional Datos As Integer = 1)
        ' Valores has 31 slots, 0 to 30, so Datos must not exceed 31. Each Read overwrites the
        ' same slots, so only the last row survives. With two rows and Datos = 2, the second row's
        ' two values are returned.
        Dim Valores(30)

        'Inicito la conexion con el comando
        Comando.CommandType = CommandType.Text

        'Evaluo a cual base de datos hay que acceder, si a Datos o Registros
        If Tipo_Conexion = "Datos" Then
            Comando.Connection = Conexion_Datos
        Else
            Comando.Connection = Conexion_Registros
        End If

        Comando.CommandText = Instruccion 'Asigno el comando enviado
        Lector = Comando.ExecuteReader()

        If Lector.HasRows Then

            Do While Lector.Read()
                For i As Integer = 0 To Datos - 1
                    ' Datos must not exceed the number of columns the query returns.
                    Valores(i) = Lector.GetValue(i)
                Next

            Loop
        End If
        Instruccion = Nothing
        Lector.Close()
        Comando.Dispose()
        Return Valores

    End Function

    ''' <summary>
    ''' Instruccion is not cleared here. The returned table belongs to the caller.
    ''' </summary>
    Public Function Fun_Cargar_Variable_Unica(Tipo_Conexion As String) As DataTable

        Dim Adaptador As New System.Data.OleDb.OleDbDataAdapter

        'Evaluo si es conexion con la BD Datos o Registros
        If Tipo_Conexion = "Datos" Then
            Adaptador = New OleDbDataAdapter(Instruccion, Conexion_Datos)

        Else
            Adaptador = New OleDbDataAdapter(Instruccion, Conexion_Registros)

        End If

        Dim Tabla As System.Data.DataTable = New DataTable
        Adaptador.Fill(Tabla)
        Return Tabla

    End Function

    ''' <summary>
    ''' Any value other than "Datos" or "Registros" reads the Configuracion database.
    ''' </summary>
    Public Function Fun_Cargar_Datos_Multiples(Tipo_Conexion As String) As DataTable
        Dim Adaptador As New System.Data.OleDb.OleDbDataAdapter

        'Evaluo si es conexion con la BD Datos o Registros
        If Tipo_Conexion = "Datos" Then
            Adaptador = New OleDbDataAdapter(Instruccion, Conexion_Datos)
        ElseIf Tipo_Conexion = "Registros" Then
            Adaptador = New OleDbDataAdapter(Instruccion, Conexion_Registros)
        Else
            Adaptador = New OleDbDataAdapter(Instruccion, Conexion_Configuracion)
        End If
        Dim Tabla As System.Data.DataTable = New DataTable
        Adaptador.Fill(Tabla)
        Return Tabla
    End Function


    ''' <summary>
    ''' The query must contain exactly one ? placeholder, which receives Fecha by position.
    ''' </summary>
    Public Function Fun_Consulta_Fecha(Tipo_Conexion As String, Fecha As DateTime) As DataTable

        'Elimino cualquier comando prexistente
        Comando.Dispose()

        'Evaluo a cual base de datos hay que acceder, si a Datos o Registros
        If Tipo_Conexion = "Datos" Then
            Comando.Connection = Conexion_Datos
        Else
            Comando.Connection = Conexion_Registros
        End If

        With Comando 'Solicito el comando principal
            .CommandText = Instruccion 'Asigno el comando enviado
            .Parameters.AddWithValue("@FechaInicio", Fecha)

            Dim Tabla As New DataTable
            Dim Adaptador As New System.Data.OleDb.OleDbDataAdapter(Comando)
            Adaptador.Fill(Tabla)
            Return Tabla
        End With

    End Function


    ''' <summary>
    ''' The query needs two ? placeholders in order: the start date, then the end date.
    ''' </summary>
    Public Function Fun_Consulta_Fecha_Acotada(Tipo_Conexion As String, Fecha_Inicial As DateTime, Fecha_Final As DateTime) As DataTable

        'Elimino cualquier comando prexistente
        Comando.Dispose()

        'Evaluo a cual base de datos hay que acceder, si a Datos o Registros
        If Tipo_Conexion = "Datos" Then
            Comando.Connection = Conexion_Datos
        Else
            Comando.Connection = Conexion_Registros
        End If

        With Comando 'Solicito el comando principal
            .CommandText = Instruccion 'Asigno el comando enviado
            .Parameters.AddWithValue("@FechaInicio", Fecha_Inicial)
            .Parameters.AddWithValue("@FechaFinal", Fecha_Final)

            Dim Tabla As New DataTable
            Dim Adaptador As New System.Data.OleDb.OleDbDataAdapter(Comando)
            Adaptador.Fill(Tabla)
            Return Tabla
        End With

    End Function

    ''' <summary>
    ''' Returns 60 for 2 and 160 for 3. Any other value falls through to the Integer default of 0.
    ''' </summary>
    Public Function Fun_Extender_Factura() As Integer

        If Extension_Factura = 2 Then
            Return 60
        ElseIf Extension_Factura = 3 Then
            Return 160
        End If

    End Function

    ''' <summary>
    ''' Apostrophes are doubled for the quoted SQL literal, so O'Brien is stored through 'O''Brien'.
    ''' In mode 19 the Estado column and the 'Activo' value are added at matching positions. Both
    ''' Modo_App checks must stay paired, or the column and value counts differ.
    ''' </summary>
    Public Sub Nuevo_Cliente(Nombre As String, ID As String, Telefono As String, Direccion As String, Anexo As String, Correo As String)

        'Creo la sentencia
        Instruccion = "INSERT INTO Clientes (" & "Nombre, Id, Telefono, Direccion, Anexo, Correo"
        ' En el modo 19 el cliente nace con Estado activo
        If Modo_App = 19 Then Instruccion &= ",Estado"
        Instruccion &= ")"
        Instruccion = Instruccion & " VALUES ('" & Replace(Nombre, "'", "''") & "','" & Replace(ID, "'", "''") & "','" & Replace(Telefono, "'", "''") & "','" & Replace(Direccion, "'", "''") & "','" & Replace(Anexo, "'", "''") & "','" & Replace(Correo, "'", "''") & "'"
        If Modo_App = 19 Then Instruccion &= ",'Activo'"
        Instruccion &= ")"
        Fun_Ejecutar_Consulta("Datos")

    End Sub

#Region "Validaciones entre Controles"

    ' Fucion para validar que el text enter en un Text Box
    Public Sub Fun_Boton_Enter(sender As Object, e As KeyPressEventArgs, Optional Foco As Object = Nothing)

        ' Enter is marked handled so the TextBox does not process it. Focus then moves either to
        ' the next control by TAB or to Foco.
        If e.KeyChar = Chr(Keys.Enter) Then
            e.Handled = True

            If IsNothing(Foco) Then

                SendKeys.Send("{TAB}")
            Else
                Foco.Focus()

            End If

        End If

    End Sub


    ''' <summary>
    ''' Unlike Fun_Boton_Enter, Enter is not marked handled here. TAB is sent only when Foco is
    ''' not given.
    ''' </summary>
    Public Sub Fun_Cmb_Enter(sender As Object, e As KeyEventArgs, Optional Foco As Object = Nothing)

        If e.KeyCode = Keys.Enter Then
            If IsNothing(Foco) Then
                SendKeys.Send("{TAB}")
            Else
                Foco.focus()
            End If
        End If

    End Sub

    ' Funcion para validar cuando envio el codigo del formulario
    Public Sub Fun_Felchas_Direccion(sender As Object, e As KeyEventArgs, Ac_Form As Form)

        If e.KeyCode = Keys.Up Then
            ' The arguments are forward False or True, tabStopOnly False, nested True and wrap
            ' True. So Up and Down also visit controls without TabStop and wrap around at the
            ' ends.
            Ac_Form.FindForm.SelectNextControl(sender, False, False, True, True)
        ElseIf e.KeyCode = Keys.Down Then
            Ac_Form.FindForm.SelectNextControl(sender, True, False, True, True)
        End If

    End Sub

    Public Sub Fun_Cmb_Leave(sender As Object, e As EventArgs, Optional Mensaje As String = "Selecione una opción valida")

        ' The message fires only for typed text that matches no item. An empty combo is accepted.
        If sender.SelectedIndex = -1 Then sender.SelectedIndex = sender.FindStringExact(sender.Text)
        If sender.SelectedIndex = -1 And sender.Text <> "" Then
            MsgBox(Mensaje, vbInformation, Nombre_Empresa)
            sender.ResetText()
            sender.Focus()
        End If
    End Sub

    Public Sub Fun_Formato_Moneda(sender As Object, e As System.EventArgs, Optional Predeterminado As String = "")
        Try
            ' "$#,##0" rounds to whole units, so 1234.56 shows as "$1,235". Text that cannot be
            ' converted becomes Predeterminado.
            sender.Text = Format(CDec(sender.Text), "$#,##0")
        Catch ex As Exception
            sender.Text = Predeterminado
        End Try
    End Sub

    Public Sub Fun_Formato_Numeros(sender As Object, e As System.EventArgs)
        If sender.Text <> "" Then
            ' Non-numeric text throws here, since there is no Try as in Fun_Formato_Moneda.
            sender.Text = Format(CDec(sender.Text), "0")
        End If
    End Sub

    Public Sub Fun_Seleccionar_Texto(sender As Object, e As System.EventArgs)
        sender.SelectAll()
    End Sub

    ' Fucnion para solo aceptar numeros
    Public Sub Fun_Solo_Numeros(sender As Object, e As KeyPressEventArgs)

        ' This blocks codes 32 to 47 (space and punctuation, including '.', ',' and '-') and
        ' everything from 58 up. Digits 48 to 57 and control keys below 32, such as Backspace,
        ' pass.
        If (Asc(e.KeyChar) >= 32 And Asc(e.KeyChar) <= 47) Or
           (Asc(e.KeyChar) >= 58) Then
            e.Handled = True
        End If

    End Sub

    Public Sub Fun_Solo_Numeros_Datgridview(Columna As String, sender As Object, e As DataGridViewEditingControlShowingEventArgs)

        If sender.Columns.Item(sender.CurrentCell.ColumnIndex).Name.ToString = Columna Then


            Try
                ' Removing before adding attaches the handler only once, even when the grid shows
                ' the same editing control again.
                RemoveHandler e.Control.KeyPress, AddressOf Fun_Solo_Numeros
                AddHandler e.Control.KeyPress, AddressOf Fun_Solo_Numeros
            Catch ex As Exception
                MsgBox("Estas ingresando un valor no valido", vbCritical, Nombre_Empresa)
            End Try
        Else
            RemoveHandler e.Control.KeyPress, AddressOf Fun_Solo_Numeros
        End If
    End Sub

    ' Funcion para solo aceptar numeros, y si se quiere decimales
    Public Sub Fun_Solo_Decimales(sender As Object, e As KeyPressEventArgs, Uso_Decimales As String)

        If Uso_Decimales = "Si" Then
            ' The comma passes as the decimal separator. A '.' is swallowed and a ',' is sent in
            ' its place, so both keys give a comma.
            If Not e.KeyChar = ","c Then
                If (Asc(e.KeyChar) >= 32 And Asc(e.KeyChar) <= 47) Or
                       (Asc(e.KeyChar) >= 58) Then
                    If e.KeyChar = "."c Then
                        e.Handled = True
                        SendKeys.Send(",")
                    End If
                    e.Handled = True
                End If
            End If
        Else
            If (Asc(e.KeyChar) >= 32 And Asc(e.KeyChar) <= 47) Or
                   (Asc(e.KeyChar) >= 58) Then
                e.Handled = True
            End If
        End If

    End Sub

    ' Funciona para evitar cualquier simbolo, en este caso esta configurado para el apostrofe y para el slash
    Public Sub Fun_Sin_Simbolos_Esp(sender As Object, e As KeyPressEventArgs)
        If Asc(e.KeyChar) = 47 Or Asc(e.KeyChar) = 39 Then
            e.Handled = True
        End If
    End Sub

    ' Funcion para eliminar los espacios en blanco al inicio y al final de cualquier control
    Public Sub Fun_Sin_Espacios(sender As Object, e As System.EventArgs)
        sender.Text = sender.Text.Trim
    End Sub

#End Region

#Region "Validacion Version"

    'Validacion de la nueva version
    Public Sub Validacion_Version(Nombre_Carpeta As String)

        Dim Carpeta_Bd As String = "D:\Dropbox\Callavia Digital\" & Nombre_Carpeta & "\"
        Dim Carpeta_Temporal As String = "D:\Escritorio\Temporal\"

        Dim Archivo_Config As String = Carpeta_Bd & "\Config.accdb"
        Dim Archivo_Datos As String = Carpeta_Bd & "\Datos.accdb"

        Dim Archivo_Config_Temporal As String = Carpeta_Temporal & "\Config.accdb"
        Dim Archivo_Datos_Temporal As String = Carpeta_Temporal & "\Datos.accdb"


        '<<<<<<<<<<<EXTRAER VALORES>>>>>>>>>>>>
        Dim Registros(3) As Object

        '####Config########
        ' Copiando BD a localhost
        If System.IO.File.Exists(Archivo_Config) Then
            ' The file is copied over the temp file so the connection opens a local copy, not the
            ' shared file. If the source is missing, whatever copy is already in the temp folder
            ' is opened.
            System.IO.File.Copy(Archivo_Config, Archivo_Config_Temporal, True)
            If Not System.IO.File.Exists(Archivo_Config) Then
                Throw New NullReferenceException("Problema")
            End If
        End If

        ' Creando base de datos desde localhost
        Dim Conexion_Config_Temp As New OleDbConnection("Provider = Microsoft.ACE.OLEDB.12.0;Data Source=" & Carpeta_Temporal & "Config.accdb;Persist Security Info=False;")
        Conexion_Config_Temp.Open()
        Comando.Connection = Conexion_Config_Temp
        Instruccion = "SELECT Version FROM Configuracion"
        Comando.CommandText = Instruccion
        Lector = Comando.ExecuteReader()
        If Lector.HasRows Then
            Do While Lector.Read()
                ' The loop keeps only the last row's Version.
                Registros(1) = Lector.GetValue(0)
            Loop
        End If
        Instruccion = Nothing
        Lector.Close()
        Comando.Dispose()
        Conexion_Config_Temp.Close()


        '###Datos
        ' Copiando BD a localhost
        If System.IO.File.Exists(Archivo_Datos) Then
            System.IO.File.Copy(Archivo_Datos, Archivo_Datos_Temporal, True)
            If Not System.IO.File.Exists(Archivo_Datos) Then
                Throw New NullReferenceException("Problema")
            End If
        End If

        ' Creando base de datos desde localhost
        Dim Conexion_Datos_Temp As New OleDbConnection("Provider = Microsoft.ACE.OLEDB.12.0;Data Source=" & Carpeta_Temporal & "Datos.accdb;Persist Security Info=False;")
        Conexion_Datos_Temp.Open()
        Comando.Connection = Conexion_Datos_Temp
        Instruccion = "SELECT Nombre_Empresa FROM Principal"
        Comando.CommandText = Instruccion
        Lector = Comando.ExecuteReader()
        If Lector.HasRows Then
            Do While Lector.Read()
                Registros(0) = Lector.GetValue(0)
            Loop
        End If
        Instruccion = Nothing
        Lector.Close()
        Comando.Dispose()
        Conexion_Datos_Temp.Close()

        ' CType of Nothing gives Nothing, so an empty Principal table makes Trim throw.
        Dim Nombre As String = CType(Registros(0), String)
        Nombre = Nombre.Trim
        Dim Version As String
        Version = CType(Registros(1), String)

        'Estas lineas de codigo son para actualizar la version y el nombre de la empresa cuando hay alguna inconsistencia con la BD
        Instruccion = "UPDATE Callavia_Clientes SET "
        Instruccion = Instruccion & "Nombre_Empresa_Callavia = '" & Replace(Nombre, "'", "''") & "', "
        Instruccion = Instruccion & "Version_Callavia = '" & Replace(Version, "'", "''") & "' "
        Instruccion = Instruccion & "WHERE Nombre_Carpeta = '" & Replace(Nombre_Carpeta, "'", "''") & "' "
        ' The update goes through the main Datos connection, not the temporary ones.
        Fun_Ejecutar_Consulta("Datos")


    End Sub

#End Region

#Region "Utilidades"

    ' Lanza la herramienta de ayuda remota.
    ' La ruta del .exe se resuelve en este orden:
    '  1. Clave "AyudaRemota_RutaLocal" de la configuracion (override manual).
    '  2. Desde Ruta: sube un nivel, y si el equipo es auxiliar sube un nivel
    '     adicional, y entra a Instalador-<Modo_Instalador>\AyudaRemota.exe.
    Public Sub LanzarAyudaRemota()
        ' Any exception, including a Parent of Nothing at a drive root or a failing Shell, ends
        ' the call silently with no message.
        Try
            ' The configured path wins when it is set and the file exists. An empty value or a
            ' missing file falls through to the derived path.
            Dim rutaExe As String = ConfigurationService.Instance.GetConfigValue("AyudaRemota_RutaLocal", "")
            If Not String.IsNullOrEmpty(rutaExe) AndAlso IO.File.Exists(rutaExe) Then
                Shell(rutaExe, AppWinStyle.NormalFocus)
                Exit Sub
            End If

            If Not String.IsNullOrEmpty(Ruta) Then
                ' Se sube a la carpeta padre de la ruta de la aplicacion.
                Dim Carpeta_Principal As String = New IO.DirectoryInfo(Ruta).Parent.FullName
                ' Si el equipo es auxiliar se sube un nivel mas.
                If Pc_Auxiliar = "Si" Then
                    Carpeta_Principal = New IO.DirectoryInfo(Carpeta_Principal).Parent.FullName
                End If
                Dim CarpetaInstalador As String = Carpeta_Principal & "\Instalador-" & Modo_Instalador
                Dim rutaAuto As String = CarpetaInstalador & "\AyudaRemota.exe"
                If IO.File.Exists(rutaAuto) Then
                    Shell(rutaAuto, AppWinStyle.NormalFocus)
                    Exit Sub
                End If
            End If

            ' Ultimo recurso: avisar al usuario que la herramienta no esta instalada localmente.
            MsgBox("La herramienta de Ayuda Remota no está instalada en este equipo." & vbCrLf &
                   "Contacta a soporte de Callavia para habilitarla.", vbInformation, "Ayuda remota")
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Module
