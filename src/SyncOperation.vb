''' <summary>
''' Holds one recorded operation: its type, SQL text and named parameters, stamped with local time
''' at construction. The parameters dictionary is kept by reference.
''' </summary>
Public Class SyncOperation
    Public Property Type As SyncOperationType
    Public Property Query As String
    Public Property Parameters As Dictionary(Of String, Object)
    Public Property Timestamp As DateTime
    
    Public Sub New(type As SyncOperationType, query As String, parameters As Dictionary(Of String, Object))
        Me.Type = type
        Me.Query = query
        Me.Parameters = parameters
        Me.Timestamp = DateTime.Now
    End Sub
End Class
