' Stand-in for System.Data.OleDb.OleDbConnection (Access through ACE, Excel through Jet): the file the
' connection string names (Datos.accdb, Registros.accdb, Config.accdb, or a workbook the Excel
' stand-in wrote) is a SQLite database, opened through System.Data.SQLite.
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.IO

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Inherits DbConnection

        Private _cadena As String = ""
        Private _archivo As String = ""
        Friend Interna As SQLiteConnection
        Private ReadOnly _columnas As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

        Shared Sub New()
            SQLiteFunction.RegisterFunction(GetType(AccessMonth))
            SQLiteFunction.RegisterFunction(GetType(AccessYear))
            SQLiteFunction.RegisterFunction(GetType(AccessDay))
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _cadena
            End Get
            Set(value As String)
                _cadena = If(value, "")
                _archivo = ""
                For Each parte As String In _cadena.Split(";"c)
                    Dim i As Integer = parte.IndexOf("="c)
                    ' Only Data Source is read, and Provider and every other key are ignored,
                    ' whereas OleDb throws ArgumentException when no Provider is given.
                    If i > 0 AndAlso parte.Substring(0, i).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then
                        _archivo = parte.Substring(i + 1).Trim().Trim(""""c)
                        If Path.DirectorySeparatorChar <> "\"c Then _archivo = _archivo.Replace("\"c, Path.DirectorySeparatorChar)
                    End If
                Next
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return _archivo
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' This is a fixed value that is returned even while closed, whereas OleDb asks the
                ' provider and throws InvalidOperationException on a closed connection.
                Return "12.00.0000"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(Interna Is Nothing, ConnectionState.Closed, Interna.State)
            End Get
        End Property

        Public Overrides Sub Open()
            If State = ConnectionState.Open Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            If Not File.Exists(_archivo) Then
                Throw New OleDbException("Could not find file '" & _archivo & "'.", &H80004005, Nothing)
            End If
            Dim b As New SQLiteConnectionStringBuilder With {.DataSource = _archivo, .FailIfMissing = True, .JournalMode = SQLiteJournalModeEnum.Wal, .BusyTimeout = 10000}
            Interna = New SQLiteConnection(b.ToString())
            Try
                Interna.Open()
            Catch ex As Exception
                Interna.Dispose()
                Interna = Nothing
                Throw AccessSql.Excepcion(ex)
            End Try
            _columnas.Clear()
        End Sub

        Public Overrides Sub Close()
            If Interna Is Nothing Then Return
            Interna.Dispose()
            Interna = Nothing
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            ' The isolation level is ignored, and a SQLiteTransaction is returned rather than an
            ' OleDbTransaction.
            Return Interna.BeginTransaction()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function

        ' Declared type of a column of one of the statement's tables (Nothing when unknown)
        Friend Function TipoColumna(tablas As List(Of String), columna As String) As String
            For Each tabla As String In tablas
                Dim cols As Dictionary(Of String, String) = Nothing
                If Not _columnas.TryGetValue(tabla, cols) Then
                    cols = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    Using cmd As New SQLiteCommand("PRAGMA table_info([" & tabla & "])", Interna), r As SQLiteDataReader = cmd.ExecuteReader()
                        While r.Read()
                            cols(r("name").ToString()) = r("type").ToString()
                        End While
                    End Using
                    _columnas(tabla) = cols
                End If
                Dim tipo As String = Nothing
                If cols.TryGetValue(columna, tipo) Then Return tipo
            Next
            Return Nothing
        End Function

        Friend Sub OlvidarColumnas()
            _columnas.Clear()
        End Sub

        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            Dim r(3) As String
            If restrictions IsNot Nothing Then
                For i As Integer = 0 To Math.Min(3, restrictions.Length - 1)
                    If restrictions(i) IsNot Nothing AndAlso Not TypeOf restrictions(i) Is DBNull Then r(i) = restrictions(i).ToString()
                Next
            End If
            ' Only the Tables and Columns schemas exist here, whereas OleDb supports many more and
            ' returns more columns in each.
            If schema = OleDbSchemaGuid.Columns Then Return Esquema("Columns", r)
            If schema = OleDbSchemaGuid.Tables Then Return Esquema("Tables", r)
            Throw New ArgumentException("OleDbSchemaGuid not supported by this stand-in.")
        End Function

        Public Overrides Function GetSchema(collectionName As String) As DataTable
            Return GetSchema(collectionName, New String() {})
        End Function

        Public Overrides Function GetSchema(collectionName As String, restrictionValues As String()) As DataTable
            Dim r(3) As String
            If restrictionValues IsNot Nothing Then Array.Copy(restrictionValues, r, Math.Min(4, restrictionValues.Length))
            Return Esquema(collectionName, r)
        End Function

        ' Tables: TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, TABLE_TYPE; Columns: ..., COLUMN_NAME, ORDINAL_POSITION, DATA_TYPE
        Private Function Esquema(coleccion As String, r() As String) As DataTable
            If State <> ConnectionState.Open Then Throw New InvalidOperationException("Invalid operation. The connection is closed.")
            Dim dt As New DataTable(coleccion)
            For Each c As String In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME"}
                dt.Columns.Add(c, GetType(String))
            Next
            Dim tablas As New List(Of String())
            Using cmd As New SQLiteCommand("SELECT name, type FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%' ORDER BY name", Interna), l As SQLiteDataReader = cmd.ExecuteReader()
                While l.Read()
                    ' TABLE_TYPE comes from sqlite_master, so it is only TABLE or VIEW, while
                    ' Access also reports types such as SYSTEM TABLE and ACCESS TABLE.
                    If r(2) Is Nothing OrElse String.Equals(r(2), l.GetString(0), StringComparison.OrdinalIgnoreCase) Then tablas.Add({l.GetString(0), l.GetString(1).ToUpperInvariant()})
                End While
            End Using
            If coleccion.Equals("Tables", StringComparison.OrdinalIgnoreCase) Then
                dt.Columns.Add("TABLE_TYPE", GetType(String))
                For Each t As String() In tablas
                    If r(3) Is Nothing OrElse r(3).Equals(t(1), StringComparison.OrdinalIgnoreCase) Then dt.Rows.Add(Nothing, Nothing, t(0), t(1))
                Next
            ElseIf coleccion.Equals("Columns", StringComparison.OrdinalIgnoreCase) Then
                dt.Columns.Add("COLUMN_NAME", GetType(String))
                dt.Columns.Add("ORDINAL_POSITION", GetType(Long))
                ' DATA_TYPE holds SQLite's declared type name as text, whereas OleDb gives a
                ' numeric OLE DB type code.
                dt.Columns.Add("DATA_TYPE", GetType(String))
                For Each t As String() In tablas
                    Using cmd As New SQLiteCommand("PRAGMA table_info([" & t(0) & "])", Interna), l As SQLiteDataReader = cmd.ExecuteReader()
                        While l.Read()
                            If r(3) Is Nothing OrElse r(3).Equals(l("name").ToString(), StringComparison.OrdinalIgnoreCase) Then
                                dt.Rows.Add(Nothing, Nothing, t(0), l("name").ToString(), CLng(l("cid")) + 1, l("type").ToString())
                            End If
                        End While
                    End Using
                Next
            Else
                ' Collections such as MetaDataCollections, which OleDb's GetSchema supports, throw
                ' here.
                Throw New ArgumentException("The requested collection (" & coleccion & ") is not defined.")
            End If
            Return dt
        End Function

    End Class

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Columns As New Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public NotInheritable Class OleDbException
        Inherits DbException

        Friend Sub New(message As String, errorCode As Integer, inner As Exception)
            MyBase.New(message, inner)
            HResult = errorCode
        End Sub
    End Class

End Namespace
