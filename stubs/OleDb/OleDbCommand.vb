' Stand-in for System.Data.OleDb.OleDbCommand, OleDbParameter and OleDbParameterCollection: the Access
' SQL is rewritten for SQLite (AccessSql) and the values are bound by position, as ACE binds them.
Imports System.Collections
Imports System.Data.Common
Imports System.Data.SQLite

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Inherits DbCommand

        Private _texto As String = ""
        Private _conexion As OleDbConnection
        Private _parametros As OleDbParameterCollection
        Private _transaccion As DbTransaction

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String)
            _texto = cmdText
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            _texto = cmdText
            _conexion = connection
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return If(_texto, "")
            End Get
            Set(value As String)
                _texto = value
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource

        Public Shadows Property Connection As OleDbConnection
            Get
                Return _conexion
            End Get
            Set(value As OleDbConnection)
                _conexion = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return _conexion
            End Get
            Set(value As DbConnection)
                _conexion = CType(value, OleDbConnection)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                If _parametros Is Nothing Then _parametros = New OleDbParameterCollection()
                Return _parametros
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return Parameters
            End Get
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return _transaccion
            End Get
            Set(value As DbTransaction)
                _transaccion = value
            End Set
        End Property

        ''' <summary>
        ''' This does nothing in this stub, whereas OleDb asks the provider to cancel a running
        ''' command.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        Public Shadows Function CreateParameter() As OleDbParameter
            Return New OleDbParameter()
        End Function

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function

        ' Like the framework's, a disposed command forgets its text, connection and parameters and can be used again
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                _texto = ""
                _conexion = Nothing
                _parametros = Nothing
                _transaccion = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

        ' Nothing when the statement has no SQLite counterpart (it then does nothing)
        Private Function Preparar(ByRef ddl As Boolean) As SQLiteCommand
            If _conexion Is Nothing Then Throw New InvalidOperationException("Connection property has not been initialized.")
            If _conexion.State <> ConnectionState.Open Then Throw New InvalidOperationException("The command requires an open and available Connection. The connection's current state is closed.")
            Dim tr As AccessTraduccion
            Try
                tr = AccessSql.Traducir(CommandText, _conexion)
            Catch ex As SQLiteException
                Throw AccessSql.Excepcion(ex)
            End Try
            ddl = tr.Ddl
            If tr.Sql Is Nothing Then Return Nothing
            ' CommandTimeout, CommandType and Transaction never reach the SQLite command, so no
            ' timeout applies, every text runs as SQL, and the transaction is not checked against
            ' the connection's, all of which OleDb enforces.
            Dim cmd As New SQLiteCommand(tr.Sql, _conexion.Interna)
            For k As Integer = 0 To tr.TiposParametros.Count - 1
                If k >= Parameters.Count Then Throw New OleDbException("No value given for one or more required parameters.", &H80040E10, Nothing)
                cmd.Parameters.AddWithValue("@p" & k, AccessSql.ValorParametro(Parameters(k).Value, tr.TiposParametros(k)))
            Next
            Return cmd
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Dim ddl As Boolean
            Using cmd As SQLiteCommand = Preparar(ddl)
                ' This returns 0 without running anything when the text has no SQLite counterpart,
                ' whereas OleDb would execute it.
                If cmd Is Nothing Then Return 0
                Try
                    Return cmd.ExecuteNonQuery()
                Catch ex As Exception
                    Throw AccessSql.Excepcion(ex)
                Finally
                    If ddl Then _conexion.OlvidarColumnas()
                End Try
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using l As OleDbDataReader = ExecuteReader()
                If l.Read() AndAlso l.FieldCount > 0 Then Return l.GetValue(0)
                Return Nothing
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As OleDbDataReader
            Dim ddl As Boolean
            Dim cmd As SQLiteCommand = Preparar(ddl)
            If cmd Is Nothing Then cmd = New SQLiteCommand("SELECT 0 WHERE 0", _conexion.Interna)
            Try
                ' SequentialAccess is dropped, so columns may be read in any order, unlike OleDb,
                ' which enforces that order.
                Return New OleDbDataReader(cmd.ExecuteReader(behavior And Not CommandBehavior.SequentialAccess), cmd)
            Catch ex As Exception
                cmd.Dispose()
                Throw AccessSql.Excepcion(ex)
            Finally
                If ddl Then _conexion.OlvidarColumnas()
            End Try
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function

    End Class

    Public NotInheritable Class OleDbParameter
        Inherits DbParameter

        Public Sub New()
        End Sub

        Public Sub New(name As String, value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        Public Overrides Property DbType As DbType = DbType.Object
        ''' <summary>
        ''' OleDbType and DbType are independent here and neither shapes how the value is bound,
        ''' whereas in OleDb setting one infers the other.
        ''' </summary>
        Public Property OleDbType As OleDbType
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        Public Overrides Sub ResetDbType()
            DbType = DbType.Object
        End Sub
    End Class

    Public Enum OleDbType
        [Date] = 7
    End Enum

    Public NotInheritable Class OleDbParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly _lista As New List(Of OleDbParameter)

        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, value))
        End Function

        Public Overloads Function Add(value As OleDbParameter) As OleDbParameter
            _lista.Add(value)
            Return value
        End Function

        Public Overloads Overrides Function Add(value As Object) As Integer
            ' A null is added as is, and the same parameter may sit in several collections,
            ' whereas OleDb throws ArgumentNullException for the first and ArgumentException for
            ' the second.
            _lista.Add(CType(value, OleDbParameter))
            Return _lista.Count - 1
        End Function

        Default Public Shadows Property Item(index As Integer) As OleDbParameter
            Get
                Return _lista(index)
            End Get
            Set(value As OleDbParameter)
                _lista(index) = value
            End Set
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _lista.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return _lista
            End Get
        End Property

        Public Overrides Sub AddRange(values As Array)
            For Each v As Object In values
                Add(v)
            Next
        End Sub

        Public Overrides Sub Clear()
            _lista.Clear()
        End Sub

        Public Overrides Function Contains(value As Object) As Boolean
            Return _lista.Contains(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            CType(_lista, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return _lista.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return _lista(index)
        End Function

        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            ' An unknown name makes IndexOf return -1, so List throws ArgumentOutOfRangeException
            ' where OleDb throws IndexOutOfRangeException, and RemoveAt and SetParameter by name
            ' behave the same way.
            Return _lista(IndexOf(parameterName))
        End Function

        Public Overrides Function IndexOf(value As Object) As Integer
            Return _lista.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return _lista.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            _lista.Insert(index, CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub Remove(value As Object)
            ' A parameter not in the collection is silently ignored, while OleDb throws
            ' ArgumentException.
            _lista.Remove(TryCast(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(index As Integer)
            _lista.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(parameterName As String)
            _lista.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            _lista(index) = CType(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            _lista(IndexOf(parameterName)) = CType(value, OleDbParameter)
        End Sub
    End Class

End Namespace
