''' <summary>
''' Constantes generales de la aplicación
''' </summary>
Public Module Constants
    ''' <summary>
    ''' Each Const value is compiled into the code that reads it, so changing one means rebuilding
    ''' every project that uses it.
    ''' </summary>
    Public Const MAX_LOGIN_ATTEMPTS As Integer = 3
    Public Const SESSION_TIMEOUT_MINUTES As Integer = 60
    Public Const MAX_FILE_SIZE_MB As Integer = 100
    Public Const DEFAULT_PAGE_SIZE As Integer = 50
    Public Const BACKUP_RETENTION_DAYS As Integer = 30

    ''' <summary>
    ''' Colores corporativos
    ''' </summary>
    Public Const CALLAVIA_PRIMARY_COLOR As String = "#0078D7"
    ''' <summary>
    ''' Same hex string as the success color below; the two stay equal only if both are edited
    ''' together.
    ''' </summary>
    Public Const CALLAVIA_SECONDARY_COLOR As String = "#10893E"
    Public Const CALLAVIA_SUCCESS_COLOR As String = "#10893E"
    Public Const CALLAVIA_WARNING_COLOR As String = "#FFC107"
    Public Const CALLAVIA_DANGER_COLOR As String = "#DC3545"
End Module
