' Runs raw SQL text through OLE DB on Conexion_Datos and returns a table, an affected-row count or
' a single value, or binds a result to a DataGridView. ExecuteNonQuery and ExecuteScalar need
' Conexion_Datos already open. The adapter's Fill opens and closes it itself when it is closed.
Imports System.Data.OleDb

Public Class AccessV15DataService
    Implements IV15DataService

    Public ReadOnly Property DatabaseType As String Implements IV15DataService.DatabaseType
        Get
            Return "Access"
        End Get
    End Property

    Public ReadOnly Property IsAvailable As Boolean Implements IV15DataService.IsAvailable
        Get
            Try
                ' Any exception while reading the connection state becomes False instead of
                ' propagating.
                Return Conexion_Datos IsNot Nothing AndAlso Conexion_Datos.State = ConnectionState.Open
            Catch
                Return False
            End Try
        End Get
    End Property

    Public Function ExecuteQuery(sql As String) As System.Data.DataTable Implements IV15DataService.ExecuteQuery
        Dim dt As New System.Data.DataTable
        Using da As New OleDbDataAdapter(sql, Conexion_Datos)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Public Function ExecuteNonQuery(sql As String) As Integer Implements IV15DataService.ExecuteNonQuery
        Using cmd As New OleDbCommand(sql, Conexion_Datos)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Function ExecuteScalar(sql As String) As Object Implements IV15DataService.ExecuteScalar
        Using cmd As New OleDbCommand(sql, Conexion_Datos)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Sub FillGrid(grid As Object, sql As String) Implements IV15DataService.FillGrid
        Dim dt As New System.Data.DataTable
        Using da As New OleDbDataAdapter(sql, Conexion_Datos)
            da.Fill(dt)
        End Using

        ' DirectCast throws InvalidCastException unless grid is a DataGridView. Setting DataSource
        ' to Nothing first makes the grid rebind to the new table.
        Dim dataGrid As DataGridView = DirectCast(grid, DataGridView)
        dataGrid.DataSource = Nothing
        dataGrid.DataSource = dt
    End Sub
End Class
