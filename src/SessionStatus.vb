Imports System

''' <summary>
''' Estado de una sesión.
''' </summary>
Public Enum SessionStatus
    ''' <summary>
    ''' Active is 0, so an uninitialised SessionStatus reads as Active.
    ''' </summary>
    Active
    Expired
    Closed
End Enum
