''' <summary>
''' Resultado de la autenticación
''' </summary>
Public Class AuthenticationResult
    ''' <summary>
    ''' Indica si la autenticación fue exitosa
    ''' </summary>
    Public Property IsSuccess As Boolean

    ''' <summary>
    ''' Usuario autenticado (si es exitoso)
    ''' </summary>
    Private _user As User

    Public Property User As User
        Get
            ' Every read and write of User is logged to the console.
            Console.WriteLine($"AuthenticationResult.User GET: _user Is Nothing={_user Is Nothing}")
            Return _user
        End Get
        Set(value As User)
            Console.WriteLine($"AuthenticationResult.User SET: value Is Nothing={value Is Nothing}")
            _user = value
        End Set
    End Property

    ''' <summary>
    ''' Mensaje de error (si falla)
    ''' </summary>
    Public Property ErrorMessage As String

    ''' <summary>
    ''' Código de error específico
    ''' </summary>
    Public Property ErrorCode As AuthenticationErrorCode

    ''' <summary>
    ''' Token de sesión generado (si es exitoso)
    ''' </summary>
    Public Property SessionToken As SessionToken

    ''' <summary>
    ''' Fecha de expiración del token
    ''' </summary>
    Public Property ExpiresAt As Date

    ''' <summary>
    ''' Constructor por defecto
    ''' </summary>
    Public Sub New()
        ' The default object is a failure with ErrorCode None, so only IsSuccess tells success
        ' from failure.
        Console.WriteLine($"AuthenticationResult Constructor por defecto llamado - estableciendo ErrorCode = None")
        IsSuccess = False
        ErrorCode = AuthenticationErrorCode.None
    End Sub

    ''' <summary>
    ''' Constructor para crear resultado de éxito
    ''' </summary>
    Public Sub New(success As Boolean, user As User, token As SessionToken, expiresAt As Date)
        Console.WriteLine($"AuthenticationResult Constructor: success={success}, user Is Nothing={user Is Nothing}")
        If user IsNot Nothing Then
            Console.WriteLine($"AuthenticationResult Constructor: user.Username={user.Username}")
        End If
        ' When success is False, ErrorCode keeps its enum default and ErrorMessage stays Nothing.
        IsSuccess = success
        ' Assigning through the property also logs the set.
        Me.User = user
        Me.SessionToken = token
        Me.ExpiresAt = expiresAt
        If success Then
            ErrorCode = AuthenticationErrorCode.None
        End If
        ' This logs the parameter, not the stored property value.
        Console.WriteLine($"AuthenticationResult Constructor: User asignado - User Is Nothing={user Is Nothing}")
    End Sub

    ''' <summary>
    ''' Constructor para crear resultado de error
    ''' </summary>
    Public Sub New(errorCode As AuthenticationErrorCode, errorMessage As String)
        Console.WriteLine($"AuthenticationResult Constructor (errorCode, errorMessage): errorCode={errorCode}, errorMessage='{errorMessage}'")
        ' Error results carry no User or SessionToken, and ExpiresAt stays Date.MinValue.
        IsSuccess = False
        Me.ErrorCode = errorCode
        Me.ErrorMessage = errorMessage
        Console.WriteLine($"AuthenticationResult Constructor: ErrorCode establecido a {errorCode}")
    End Sub
End Class
