' Runs raw SQL strings, returning a DataTable, an Integer or a single Object, or filling a grid
' passed as Object.
Imports System.Data

Public Interface IV15DataService
    Function ExecuteQuery(sql As String) As DataTable
    Function ExecuteNonQuery(sql As String) As Integer
    Function ExecuteScalar(sql As String) As Object
    Sub FillGrid(grid As Object, sql As String)
    ReadOnly Property DatabaseType As String
    ReadOnly Property IsAvailable As Boolean
End Interface
