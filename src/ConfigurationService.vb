' Keeps application settings as text rows in the Configuracion_Sistema table, reached through the
' shared OLE DB connection that GetConnection returns. EnsureConfigurationTable creates that table
' when it is absent and seeds six default rows through InsertInitialConfiguration; without the
' table, the other calls fail silently. GetConfigValue reads one Valor by Clave, SetConfigValue
' updates or inserts a row, and DeleteConfigValue removes one. Each of these four opens the
' connection when needed, leaves it open, and swallows every exception, so failures show up only
' as defaults or unchanged rows. Option Compare Text makes this file's = and <> string comparisons
' case-insensitive.
Option Compare Text

Imports System.Data.OleDb

''' <summary>
''' A single instance is shared through Instance. Apart from the singleton pair it has no fields, so
''' all state lives in the database and in Variables_Generales.
''' </summary>
Public Class ConfigurationService
    ' SINGLETON
    ' -------------------------------------------------------------------

    Private Shared _instance As ConfigurationService
    Private Shared ReadOnly _lock As New Object()

    Public Shared ReadOnly Property Instance As ConfigurationService
        Get
            ' Double-checked locking: the outer test skips the lock once the instance exists, and
            ' the inner test stops a thread that waited on _lock from creating a second instance.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New ConfigurationService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    Public Sub EnsureConfigurationTable()
        Try
            Dim conn As OleDbConnection = GetConnection()
            If conn Is Nothing Then Return

            ' The connection belongs to Variables_Generales, so it is opened here when closed and
            ' is never closed or disposed by this class.
            If conn.State <> ConnectionState.Open Then
                conn.Open()
            End If

            ' Crear tabla si no existe
            Dim tableExists As Boolean = False
            ' The restriction array follows the OLE DB Tables schema order (catalog, schema, table
            ' name, table type). Only the name is fixed, so a table of any type with that name
            ' counts as present.
            Dim schemaTable As DataTable = conn.GetSchema("Tables", New String() {Nothing, Nothing, "Configuracion_Sistema", Nothing})

            If schemaTable.Rows.Count > 0 Then
                tableExists = True
            End If

            If Not tableExists Then
                ' Clave is UNIQUE, so a second row with the same key fails on insert. Valor holds
                ' at most 255 characters, and every setting is stored as text, with Tipo only
                ' recording the intended type.
                Dim createCommand As String =
                     "CREATE TABLE Configuracion_Sistema " &
                     "(ID AUTOINCREMENT PRIMARY KEY, " &
                     "Clave TEXT(50) NOT NULL UNIQUE, " &
                     "Valor TEXT(255), " &
                     "Tipo TEXT(20), " &
                     "Descripcion TEXT(255), " &
                     "Fecha_Actualizacion DATETIME, " &
                     "Usuario_Actualizacion TEXT(50))"

                Using cmd As OleDbCommand = New OleDbCommand(createCommand, conn)
                    cmd.ExecuteNonQuery()
                End Using

                InsertInitialConfiguration(conn)
            Else
                ' Tema_Callavia_Actual is the only marker checked. If it exists, the other defaults
                ' are not checked. If it alone was deleted, seeding runs again against rows that
                ' are still there.
                Dim queryCount As String = "SELECT COUNT(*) FROM Configuracion_Sistema WHERE Clave = 'Tema_Callavia_Actual'"

                Using cmd As OleDbCommand = New OleDbCommand(queryCount, conn)
                    ' COUNT(*) always yields one row, so ExecuteScalar returns the count here and
                    ' never Nothing.
                    Dim count As Integer = CInt(cmd.ExecuteScalar())

                    If count = 0 Then
                        InsertInitialConfiguration(conn)
                    End If
                End Using
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the six default rows one after another on a single command, and an exception on any
    ''' row skips the rest. If only Tema_Callavia_Actual had been deleted, its insert succeeds,
    ''' Modo_Negocio then breaks the UNIQUE rule on Clave, and the four rows after it are not
    ''' attempted.
    ''' </summary>
    Private Sub InsertInitialConfiguration(connection As OleDbConnection)
        Try
            Dim insertCommand As String =
                "INSERT INTO Configuracion_Sistema " &
                "(Clave, Valor, Tipo, Descripcion, Fecha_Actualizacion, Usuario_Actualizacion) " &
                "VALUES (?, ?, ?, ?, ?, ?)"

            Using cmd As OleDbCommand = New OleDbCommand(insertCommand, connection)
                ' OLE DB binds ? markers by position and ignores the @ names. Each row therefore
                ' clears the previous six parameters and adds its own in the same order as the
                ' column list.
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@Clave", "Tema_Callavia_Actual")
                ' Stored as the text "0", since Valor is a TEXT column.
                cmd.Parameters.AddWithValue("@Valor", 0.ToString())
                cmd.Parameters.AddWithValue("@Tipo", "Integer")
                cmd.Parameters.AddWithValue("@Descripcion", "Tema de color actual del sistema Callavia")
                ' AddWithValue infers DBTimeStamp for a DateTime. The returned parameter is
                ' switched to OleDbType.Date to match the DATETIME column.
                cmd.Parameters.AddWithValue("@Fecha_Actualizacion", DateTime.Now).OleDbType = OleDbType.Date
                cmd.Parameters.AddWithValue("@Usuario_Actualizacion", "Sistema")
                cmd.ExecuteNonQuery()

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@Clave", "Modo_Negocio")
                cmd.Parameters.AddWithValue("@Valor", "Comidas")
                cmd.Parameters.AddWithValue("@Tipo", "String")
                cmd.Parameters.AddWithValue("@Descripcion", "Modo de negocio de la aplicación (Comidas, Almacen, Tienda, Empresa)")
                cmd.Parameters.AddWithValue("@Fecha_Actualizacion", DateTime.Now).OleDbType = OleDbType.Date
                cmd.Parameters.AddWithValue("@Usuario_Actualizacion", "Sistema")
                cmd.ExecuteNonQuery()

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@Clave", "Color_Primario_R")
                ' The primary color defaults 0, 120, 215 are the button blue used by
                ' CreateCallaviaButton and the light theme.
                cmd.Parameters.AddWithValue("@Valor", "0")
                cmd.Parameters.AddWithValue("@Tipo", "Integer")
                cmd.Parameters.AddWithValue("@Descripcion", "Componente Red del color primario")
                cmd.Parameters.AddWithValue("@Fecha_Actualizacion", DateTime.Now).OleDbType = OleDbType.Date
                cmd.Parameters.AddWithValue("@Usuario_Actualizacion", "Sistema")
                cmd.ExecuteNonQuery()

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@Clave", "Color_Primario_G")
                cmd.Parameters.AddWithValue("@Valor", "120")
                cmd.Parameters.AddWithValue("@Tipo", "Integer")
                cmd.Parameters.AddWithValue("@Descripcion", "Componente Green del color primario")
                cmd.Parameters.AddWithValue("@Fecha_Actualizacion", DateTime.Now).OleDbType = OleDbType.Date
                cmd.Parameters.AddWithValue("@Usuario_Actualizacion", "Sistema")
                cmd.ExecuteNonQuery()

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@Clave", "Color_Primario_B")
                cmd.Parameters.AddWithValue("@Valor", "215")
                cmd.Parameters.AddWithValue("@Tipo", "Integer")
                cmd.Parameters.AddWithValue("@Descripcion", "Componente Blue del color primario")
                cmd.Parameters.AddWithValue("@Fecha_Actualizacion", DateTime.Now).OleDbType = OleDbType.Date
                cmd.Parameters.AddWithValue("@Usuario_Actualizacion", "Sistema")
                cmd.ExecuteNonQuery()

                Dim funcionesWebValor As String = "True"
                ' A Business_Id equal to principal in any letter case, such as Principal, stores
                ' False; Nothing, empty or any other id stores True. The null test comes first so
                ' Equals is never called on Nothing.
                If Not String.IsNullOrEmpty(Variables_Generales.Business_Id) AndAlso Variables_Generales.Business_Id.Equals("principal", StringComparison.OrdinalIgnoreCase) Then
                    funcionesWebValor = "False"
                End If

                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@Clave", "FuncionesWebHabilitadas")
                cmd.Parameters.AddWithValue("@Valor", funcionesWebValor)
                cmd.Parameters.AddWithValue("@Tipo", "Boolean")
                cmd.Parameters.AddWithValue("@Descripcion", "Indica si el tenant tiene funciones web habilitadas")
                cmd.Parameters.AddWithValue("@Fecha_Actualizacion", DateTime.Now).OleDbType = OleDbType.Date
                cmd.Parameters.AddWithValue("@Usuario_Actualizacion", "Sistema")
                cmd.ExecuteNonQuery()
            End Using

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns defaultValue when there is no connection, no row for clave, or any exception, for
    ''' example a missing table.
    ''' </summary>
    Public Function GetConfigValue(clave As String, defaultValue As String) As String
        Try
            Dim conn As OleDbConnection = GetConnection()
            If conn Is Nothing Then Return defaultValue

            If conn.State <> ConnectionState.Open Then
                conn.Open()
            End If

            Dim query As String = "SELECT Valor FROM Configuracion_Sistema WHERE Clave = ?"

            Using cmd As OleDbCommand = New OleDbCommand(query, conn)
                cmd.Parameters.AddWithValue("@Clave", clave)
                Dim result As Object = cmd.ExecuteScalar()

                ' ExecuteScalar gives Nothing when no row matches but DBNull.Value for a row whose
                ' Valor is NULL. DBNull passes this test and its ToString is an empty string, so
                ' such a row returns an empty string rather than defaultValue.
                If result IsNot Nothing Then
                    Return result.ToString()
                End If
            End Using
        Catch ex As Exception
        End Try

        Return defaultValue
    End Function

    ''' <summary>
    ''' Upserts by Clave: a count query chooses between UPDATE and INSERT, and both stamp the
    ''' current time and the acting user. The check and the write are separate statements with no
    ''' transaction between them.
    ''' </summary>
    Public Sub SetConfigValue(clave As String, valor As String, tipo As String, descripcion As String)
        Try

            Dim conn As OleDbConnection = GetConnection()
            If conn Is Nothing Then Return

            If conn.State <> ConnectionState.Open Then
                conn.Open()
            End If

            Dim queryExiste As String = "SELECT COUNT(*) FROM Configuracion_Sistema WHERE Clave = ?"

            Dim existeClave As Boolean = False

            Using cmd As OleDbCommand = New OleDbCommand(queryExiste, conn)
                cmd.Parameters.AddWithValue("@Clave", clave)
                Dim result = cmd.ExecuteScalar()
                ' CInt runs only after the Nothing test, and any count above zero means the key
                ' exists.
                existeClave = result IsNot Nothing AndAlso CInt(result) > 0
            End Using

            If existeClave Then

                ' An empty or missing Variables_Generales.Usuario is recorded as Sistema, the same
                ' name the seeding rows carry.
                Dim usuario As String = If(String.IsNullOrEmpty(Variables_Generales.Usuario), "Sistema", Variables_Generales.Usuario)
                ' The timestamp goes into the SQL text as a #...# date literal, year first and
                ' with a 24-hour clock (14 rather than 2 PM).
                Dim fechaActual As String = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")

                Dim queryUpdate As String =
                "UPDATE Configuracion_Sistema SET " &
                "Valor = ?, " &
                "Tipo = ?, " &
                "Descripcion = ?, " &
                $"Fecha_Actualizacion = #{fechaActual}#, " &
                "Usuario_Actualizacion = ? " &
                "WHERE Clave = ?"

                ' Because the date is a literal, only five markers remain, and parameters must be
                ' added in the order Valor, Tipo, Descripcion, Usuario_Actualizacion, Clave. A new
                ' ? needs its parameter inserted at the matching position.
                Using cmd As OleDbCommand = New OleDbCommand(queryUpdate, conn)
                    cmd.Parameters.AddWithValue("@Valor", valor)
                    cmd.Parameters.AddWithValue("@Tipo", tipo)
                    cmd.Parameters.AddWithValue("@Descripcion", descripcion)
                    cmd.Parameters.AddWithValue("@Usuario_Actualizacion", usuario)
                    cmd.Parameters.AddWithValue("@Clave", clave)
                    Dim resultadoUpdate As Integer = cmd.ExecuteNonQuery()

                    If resultadoUpdate > 0 Then

                        Dim queryVerificar As String = "SELECT Valor FROM Configuracion_Sistema WHERE Clave = ?"
                        Using cmdVerificar As OleDbCommand = New OleDbCommand(queryVerificar, conn)
                            cmdVerificar.Parameters.AddWithValue("@Clave", clave)
                            Dim valorVerificacion = cmdVerificar.ExecuteScalar()
                            If valorVerificacion IsNot Nothing AndAlso valorVerificacion.ToString() <> valor Then
                            End If
                        End Using
                    Else
                        Dim queryVerificar As String = "SELECT Clave, Valor FROM Configuracion_Sistema WHERE Clave = ?"
                        Using cmdVerificar As OleDbCommand = New OleDbCommand(queryVerificar, conn)
                            cmdVerificar.Parameters.AddWithValue("@Clave", clave)
                            Using reader As OleDbDataReader = cmdVerificar.ExecuteReader()
                                If reader.Read() Then
                                Else
                                End If
                            End Using
                        End Using
                    End If
                End Using
            Else

                Dim usuario As String = If(String.IsNullOrEmpty(Variables_Generales.Usuario), "Sistema", Variables_Generales.Usuario)
                Dim fechaActual As String = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")

                Dim queryInsert As String =
                "INSERT INTO Configuracion_Sistema " &
                "(Clave, Valor, Tipo, Descripcion, Fecha_Actualizacion, Usuario_Actualizacion) " &
                "VALUES " &
                $"(?, ?, ?, ?, #{fechaActual}#, ?)"

                ' Here the date literal sits between Descripcion and Usuario_Actualizacion, so the
                ' five parameters follow the column order with the date skipped.
                Using cmd As OleDbCommand = New OleDbCommand(queryInsert, conn)
                    cmd.Parameters.AddWithValue("@Clave", clave)
                    cmd.Parameters.AddWithValue("@Valor", valor)
                    cmd.Parameters.AddWithValue("@Tipo", tipo)
                    cmd.Parameters.AddWithValue("@Descripcion", descripcion)
                    cmd.Parameters.AddWithValue("@Usuario_Actualizacion", usuario)
                    ' If another caller inserted the same Clave after the count query, the UNIQUE
                    ' violation lands in the catch below and the method returns without error.
                    cmd.ExecuteNonQuery()

                    Dim queryVerificar As String = "SELECT Valor FROM Configuracion_Sistema WHERE Clave = ?"
                    Using cmdVerificar As OleDbCommand = New OleDbCommand(queryVerificar, conn)
                        cmdVerificar.Parameters.AddWithValue("@Clave", clave)
                        Dim valorVerificacion = cmdVerificar.ExecuteScalar()
                    End Using
                End Using
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A missing key deletes nothing and raises nothing. Deleting Tema_Callavia_Actual makes the next
    ''' EnsureConfigurationTable call seed the defaults again.
    ''' </summary>
    Public Sub DeleteConfigValue(clave As String)
        Try
            Dim conn As OleDbConnection = GetConnection()
            If conn Is Nothing Then Return

            If conn.State <> ConnectionState.Open Then
                conn.Open()
            End If

            Dim query As String = "DELETE FROM Configuracion_Sistema WHERE Clave = ?"

            Using cmd As OleDbCommand = New OleDbCommand(query, conn)
                cmd.Parameters.AddWithValue("@Clave", clave)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Every public method goes through here, and a Nothing result makes each of them return early
    ''' without touching the database.
    ''' </summary>
    Private Function GetConnection() As OleDbConnection
        ' Utilizar la conexión global configurada en Variables_Generales
        Return Variables_Generales.Conexion_Datos
    End Function

End Class
