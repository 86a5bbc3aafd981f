''' <summary>
''' Factory para crear instancias de IV15DataService (singleton)
''' </summary>
Public NotInheritable Class V15DataServiceFactory

    ''' <summary>
    ''' Instancia única del servicio de datos
    ''' </summary>
    Private Shared _current As IV15DataService

    ''' <summary>
    ''' Indica si se debe usar SQLite (por defecto True)
    ''' </summary>
    Private Shared _useSQLite As Boolean = True

    ''' <summary>
    ''' Obtiene o establece si se debe usar SQLite como motor de base de datos
    ''' </summary>
    Public Shared Property UseSQLite() As Boolean
        Get
            Return _useSQLite
        End Get
        Set(ByVal value As Boolean)
            ' Siempre forzar SQLite - ignorar cualquier intento de cambiar a Access
            If Not value Then
                ' A False value is replaced by True, so this property only ever holds True.
                ' The Access branch in GetService is then reached only when SQLite reports it
                ' is unavailable.
                value = True
            End If

            If _useSQLite <> value Then
                _useSQLite = value
                ' Clearing the cached instance makes the next GetService call build a service
                ' for the new setting.
                _current = Nothing ' Forzar recreación del servicio
            End If
        End Set
    End Property

    ''' <summary>
    ''' Obtiene la instancia única del servicio de datos V15
    ''' </summary>
    ''' <returns>Instancia de IV15DataService</returns>
    Public Shared Function GetService() As IV15DataService
        ' Si ya tenemos una instancia válida, devolverla
        If _current IsNot Nothing AndAlso _current.IsAvailable Then
            ' A cached service that reports itself unavailable is dropped, and a new one is
            ' built on that call.
            Return _current
        End If

        ' Crear nueva instancia según la configuración
        If _useSQLite Then
            Dim sqliteService = New SQLiteV15DataService()
            If sqliteService.IsAvailable Then
                _current = sqliteService
                Return _current
            End If
        End If

        ' Si SQLite no está disponible, usar Access como respaldo
        _current = New AccessV15DataService()
        Return _current
    End Function

    ''' <summary>
    ''' Limpia la instancia actual del servicio (para testing)
    ''' </summary>
    Public Shared Sub Reset()
        _current = Nothing
    End Sub

End Class
