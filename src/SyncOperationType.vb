' Five operation kinds: Query, Command, and the Insert, Update and Delete writes.
Imports System

Public Enum SyncOperationType
    Query
    Command
    Insert
    Update
    Delete
End Enum
