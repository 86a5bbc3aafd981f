Imports System

Namespace Core.Commands
    ''' <summary>
    ''' Marker interface para todos los Commands en el sistema.
    ''' </summary>
    Public Interface ICommand
        ReadOnly Property CommandId As String
        ReadOnly Property Timestamp As DateTime
        ''' <summary>
        ''' Unlike the read-only members, Context has a setter, so it may be replaced or left
        ''' Nothing.
        ''' </summary>
        Property Context As System.Collections.Generic.Dictionary(Of String, Object)
    End Interface
End Namespace
