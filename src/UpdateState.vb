' Seven update states; Error is bracketed because it is a Visual Basic keyword.
Imports System
Public Enum UpdateState
    Idle
    Checking
    UpdateAvailable
    NoUpdate
    [Error]
    Updating
    RestartRequired
End Enum
