''' <summary>
''' Contrato – Repository de Usuarios (arquitectura hexagonal)
''' </summary>
Public Interface IUserRepository
    ''' <summary>
    ''' Looks a user up by its string identifier, the same key that DeleteAsync,
    ''' UpdateLastLoginAsync and ChangeStatusAsync take.
    ''' </summary>
    Function GetByIdAsync(userId As String) As System.Threading.Tasks.Task(Of User)
    Function GetByUsernameAsync(username As String) As System.Threading.Tasks.Task(Of User)
    Function GetAllAsync() As System.Threading.Tasks.Task(Of System.Collections.Generic.List(Of User))
    Function GetActiveUsersAsync() As System.Threading.Tasks.Task(Of System.Collections.Generic.List(Of User))
    ''' <summary>
    ''' Returns a User rather than a flag, unlike UpdateAsync and DeleteAsync, which report their
    ''' outcome as a Boolean.
    ''' </summary>
    Function CreateAsync(user As User) As System.Threading.Tasks.Task(Of User)
    Function UpdateAsync(user As User) As System.Threading.Tasks.Task(Of Boolean)
    Function DeleteAsync(userId As String) As System.Threading.Tasks.Task(Of Boolean)
    Function ExistsAsync(username As String) As System.Threading.Tasks.Task(Of Boolean)
    Function SearchAsync(searchTerm As String) As System.Threading.Tasks.Task(Of System.Collections.Generic.List(Of User))
    Function UpdateLastLoginAsync(userId As String) As System.Threading.Tasks.Task(Of Boolean)
    ''' <summary>
    ''' Takes the target active state as a parameter, so this one method both activates and
    ''' deactivates a user.
    ''' </summary>
    Function ChangeStatusAsync(userId As String, isActive As Boolean) As System.Threading.Tasks.Task(Of Boolean)
End Interface
