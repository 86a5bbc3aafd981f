''' <summary>
''' Module members are promoted to the enclosing namespace, so these types are reachable as
''' Callavia.CallaviaTema without the module name.
''' </summary>
Public Module TypeDefinitions
    ''' <summary>
    ''' Representa un dato del sistema que suele ser único
    ''' </summary>
    Public Enum CallaviaTema
        ''' <summary>
        ''' Values are numbered from 0 in declaration order; inserting or reordering members changes
        ''' the number of every later member.
        ''' </summary>
        Azul
        Oscuro
        Claro
        Verde
        Rojo
        Amarillo
        Naranja
        Morado
        Turquesa
        Rosa
        Negro
        Personalizado
    End Enum
    ''' <summary>
    ''' Enumeración que representa los diferentes tipos de elementos Callavia en la aplicación.
    ''' </summary>
    Public Enum CallaviaElementType
        Titulo
        Subtitulo
        Boton
        Label
        TextBox
        Panel
        ComboBox
        DataGridView
        MenuStrip
        ToolStrip
    End Enum
    ''' <summary>
    ''' Enumeración que define los diferentes tipos de modos de negocio en la aplicación.
    ''' </summary>
    Public Enum ModoNegocio
        ''' <summary>
        ''' This is a distinct type from ApplicationMode; converting between them by number maps
        ''' Almacen (1) to Taller and Empresa (3) to Disco.
        ''' </summary>
        Comidas
        Almacen
        Tienda
        Empresa
    End Enum

    ''' <summary>
    ''' Enumeración que define los diferentes estados de un usuario, incluyendo activo, inactivo, suspendido y pendiente.
    ''' </summary>
    Public Enum UserStatus
        Active
        Inactive
        Suspended
        Pending
    End Enum

    ''' <summary>
    ''' Enumeración que define los niveles de importancia de una notificación.
    ''' </summary>
    Public Enum NotificationType
        Info
        Success
        Warning
        [Error]
    End Enum

    ''' <summary>
    ''' Enumeración que define los diferentes tipos de bases de datos con las que se puede conectar la aplicación.
    ''' </summary>
    Public Enum DatabaseType
        Access
        SQLite
        PostgreSQL
        SQLServer
    End Enum
    ''' <summary>
    ''' Enumeración que define los diferentes estados en los que puede encontrarse una conexión con el servidor.
    ''' </summary>
    Public Enum ConnectionStatus
        Offline
        Connecting
        Online
        Disconnected
        ''' <summary>
        ''' ErrorState (4) and Error (5) are separate values, so a check against one does not match
        ''' the other.
        ''' </summary>
        ErrorState
        ''' <summary>
        ''' Brackets are required because Error is a Visual Basic keyword.
        ''' </summary>
        [Error]
    End Enum

    ''' <summary>
    ''' Enumeración que define los diferentes estados que puede tener una operación en el sistema de sincronización.
    ''' </summary>
    Public Enum OperationStatus
        Pending
        InProgress
        Completed
        Failed
        Cancelled
    End Enum

    ''' <summary>
    ''' Enumeración que define los niveles de importancia para los registros de la aplicación.
    ''' </summary>
    Public Enum LogLevel
        Debug
        Info
        Warning
        [Error]
        Critical
    End Enum

    ''' <summary>Tipo de entrada de LogService.</summary>
    Public Enum LogType
        ConfigInfo
    End Enum

    ''' <summary>
    ''' Enumeración que define los diferentes modos de operación de la aplicación según el tipo de negocio.
    ''' </summary>
    Public Enum ApplicationMode
        Comidas
        Taller
        Tienda
        Disco
        General
    End Enum

    ''' <summary>
    ''' Enumeración que define los diferentes tipos de archivos soportados por la aplicación.
    ''' </summary>
    Public Enum FileType
        Image
        Document
        Spreadsheet
        Database
        Configuration
        Log
    End Enum

    ''' <summary>
    ''' Clase que representa una operación de sincronización que puede ser ejecutada localmente.
    ''' </summary>
    Public Class SyncOperation
        ''' <summary>
        ''' Each instance gets a fresh Guid at construction, which an object initializer or
        ''' deserializer may then overwrite.
        ''' </summary>
        Public Property Id As Guid = Guid.NewGuid()
        Public Property OperationType As String = String.Empty
        Public Property TableName As String = String.Empty
        Public Property Data As Object = Nothing
        ''' <summary>
        ''' Local time taken when the object is created, not when the operation runs.
        ''' </summary>
        Public Property Timestamp As DateTime = DateTime.Now
        Public Property Status As OperationStatus = OperationStatus.Pending
    End Class

    ''' <summary>
    ''' Clase que proporciona datos para el evento de cambio de estado de la conexión a la base de datos.
    ''' </summary>
    Public Class ConnectionStatusChangedEventArgs
        Inherits EventArgs

        Public Property OldStatus As ConnectionStatus
        Public Property NewStatus As ConnectionStatus
        Public Property Message As String

        Public Sub New(oldStatus As ConnectionStatus, newStatus As ConnectionStatus, message As String)
            Me.OldStatus = oldStatus
            Me.NewStatus = newStatus
            Me.Message = message
        End Sub
    End Class

    ''' <summary>
    ''' Resultado de una operación general, incluyendo éxito/fallo y datos adicionales.
    ''' </summary>
    Public Class OperationResult
        Public Property Success As Boolean = False
        Public Property Message As String = String.Empty
        Public Property Data As Object = Nothing
        Public Property ErrorCode As String = String.Empty

        ''' <summary>
        ''' A result left unset reads as a failure, since Success defaults to False.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(success As Boolean, message As String)
            Me.Success = success
            Me.Message = message
        End Sub

        ''' <summary>
        ''' Crea un resultado exitoso
        ''' </summary>
        Public Shared Function CreateSuccess(message As String, Optional data As Object = Nothing) As OperationResult
            ' ErrorCode stays empty on success.
            Return New OperationResult(True, message) With {.Data = data}
        End Function

        ''' <summary>
        ''' Crea un resultado de error
        ''' </summary>
        Public Shared Function CreateFailure(message As String, Optional errorCode As String = "") As OperationResult
            ' Data stays Nothing on failure.
            Return New OperationResult(False, message) With {.ErrorCode = errorCode}
        End Function


    End Class

    ''' <summary>
    ''' Configuración de conexión a base de datos
    ''' </summary>
    Public Class DatabaseConnection
        Public Property Type As DatabaseType = DatabaseType.Access
        Public Property ConnectionString As String = String.Empty
        Public Property Server As String = String.Empty
        Public Property Database As String = String.Empty
        Public Property Username As String = String.Empty
        Public Property Password As String = String.Empty
        Public Property Port As Integer = 0
        Public Property Timeout As Integer = 30
    End Class

    ''' <summary>
    ''' Información básica de un archivo
    ''' </summary>
    Public Class FileInfo
        ''' <summary>
        ''' In code that imports both Callavia and System.IO, this name is ambiguous and must be
        ''' qualified.
        ''' </summary>
        Public Property Name As String = String.Empty
        Public Property Path As String = String.Empty
        Public Property Size As Long = 0
        Public Property Type As FileType = FileType.Document
        ''' <summary>
        ''' Both dates default to construction time, not to the file's own timestamps.
        ''' </summary>
        Public Property CreatedDate As Date = Date.Now
        Public Property ModifiedDate As Date = Date.Now
        Public Property Extension As String = String.Empty
    End Class

    ''' <summary>
    ''' Configuración general de la aplicación
    ''' </summary>
    Public Class ApplicationConfig
        Public Property Mode As ApplicationMode = ApplicationMode.General
        ''' <summary>
        ''' This is free text, not a CallaviaTema value; nothing here converts between them.
        ''' </summary>
        Public Property Theme As String = "Light"
        Public Property Language As String = "es-ES"
        ''' <summary>
        ''' The initializer runs per instance, so each config owns its own DatabaseConnection.
        ''' </summary>
        Public Property DatabaseConnection As DatabaseConnection = New DatabaseConnection()
        Public Property LogLevel As LogLevel = LogLevel.Info
        Public Property AutoSave As Boolean = True
        Public Property AutoBackup As Boolean = False
    End Class

End Module
