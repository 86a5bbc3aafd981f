''' <summary>
''' Contenedor de Inyección de Dependencias simple
''' </summary>
Public Class DependencyContainer

    Private Shared _instance As DependencyContainer
    Private ReadOnly _services As Dictionary(Of Type, Object)
    Private ReadOnly _singletons As Dictionary(Of Type, Object)
    Private Shared ReadOnly _lockObject As New Object()

    ''' <summary>
    ''' Instancia singleton del contenedor
    ''' </summary>
    Public Shared ReadOnly Property Instance As DependencyContainer
        Get
            If _instance Is Nothing Then
                SyncLock _lockObject
                    If _instance Is Nothing Then
                        _instance = New DependencyContainer()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    Public Sub New()
        _services = New Dictionary(Of Type, Object)()
        _singletons = New Dictionary(Of Type, Object)()
    End Sub

    ''' <summary>
    ''' Registra un servicio con instancia por petición (transient)
    ''' </summary>
    ''' <typeparam name="TInterface">Tipo de la interfaz</typeparam>
    ''' <typeparam name="TImplementation">Tipo de la implementación</typeparam>
    Public Sub RegisterTransient(Of TInterface, TImplementation)()
        _services(GetType(TInterface)) = GetType(TImplementation)
    End Sub

    ''' <summary>
    ''' Registra un servicio como singleton
    ''' </summary>
    ''' <typeparam name="TInterface">Tipo de la interfaz</typeparam>
    ''' <typeparam name="TImplementation">Tipo de la implementación</typeparam>
    Public Sub RegisterSingleton(Of TInterface, TImplementation)()
        _singletons(GetType(TInterface)) = GetType(TImplementation)
    End Sub

    ''' <summary>
    ''' Registra una instancia específica
    ''' </summary>
    ''' <typeparam name="TInterface">Tipo de la interfaz</typeparam>
    ''' <param name="instance">Instancia a registrar</param>
    Public Sub RegisterInstance(Of TInterface)(instance As TInterface)
        _singletons(GetType(TInterface)) = instance
    End Sub

    ''' <summary>
    ''' Resuelve una dependencia
    ''' </summary>
    ''' <typeparam name="T">Tipo a resolver</typeparam>
    ''' <returns>Instancia del servicio</returns>
    Public Function Resolve(Of T)() As T
        Dim serviceType As Type = GetType(T)

        ' Intentar resolver como singleton
        If _singletons.ContainsKey(serviceType) Then
            Dim instance As Object = _singletons(serviceType)
            If instance IsNot Nothing AndAlso TypeOf instance Is T Then
                Return CType(instance, T)
            ElseIf TypeOf instance Is Type Then
                instance = Activator.CreateInstance(CType(instance, Type))
                _singletons(serviceType) = instance
                Return CType(instance, T)
            End If
        End If

        ' Resolver como transient
        If _services.ContainsKey(serviceType) Then
            Return CType(Activator.CreateInstance(CType(_services(serviceType), Type)), T)
        End If

        ' Si no está registrado, lanzar excepción
        Throw New InvalidOperationException($"Servicio {serviceType.Name} no está registrado")
    End Function

    ''' <summary>
    ''' Verifica si un servicio está registrado
    ''' </summary>
    ''' <typeparam name="T">Tipo del servicio</typeparam>
    ''' <returns>True si está registrado</returns>
    Public Function IsRegistered(Of T)() As Boolean
        Dim serviceType As Type = GetType(T)
        Return _services.ContainsKey(serviceType) OrElse _singletons.ContainsKey(serviceType)
    End Function

    ''' <summary>
    ''' Limpia todos los servicios registrados
    ''' </summary>
    Public Sub Clear()
        _services.Clear()
        _singletons.Clear()
    End Sub

    ''' <summary>
    ''' Obtiene el número de servicios registrados
    ''' </summary>
    ''' <returns>Número total de servicios</returns>
    Public Function GetServiceCount() As Integer
        Return _services.Count + _singletons.Count
    End Function

    ''' <summary>
    ''' Configura el sistema de autenticación para usar el nuevo sistema
    ''' </summary>
    Public Shared Sub ConfigureAuthenticationServices()
        Try
            Console.WriteLine("DependencyContainer.ConfigureAuthenticationServices: Iniciando configuración...")

            Dim container As DependencyContainer = DependencyContainer.Instance

            ' Registrar DatabaseConnectionService (requerido por AuthenticationService)
            Console.WriteLine("DependencyContainer.ConfigureAuthenticationServices: Registrando DatabaseConnectionService...")
            If Not container.IsRegistered(Of DatabaseConnectionService)() Then
                Dim dbConnectionService As New DatabaseConnectionService()
                container.RegisterInstance(Of DatabaseConnectionService)(dbConnectionService)
            End If

            ' Registrar IAuthenticationService (nuevo sistema de autenticación)
            Console.WriteLine("DependencyContainer.ConfigureAuthenticationServices: Registrando AuthenticationService...")
            If Not container.IsRegistered(Of IAuthenticationService)() Then
                Dim dbConnection As DatabaseConnectionService = container.Resolve(Of DatabaseConnectionService)()
                Dim authService As New AuthenticationService(dbConnection, Nothing)
                container.RegisterInstance(Of IAuthenticationService)(authService)
            End If

            ' Registrar IUserRepository
            Console.WriteLine("DependencyContainer.ConfigureAuthenticationServices: Registrando UserRepository...")
            If Not container.IsRegistered(Of IUserRepository)() Then
                container.RegisterTransient(Of IUserRepository, UserRepository)()
            End If

            ' Registrar ISessionRepository
            Console.WriteLine("DependencyContainer.ConfigureAuthenticationServices: Registrando SessionRepository...")
            If Not container.IsRegistered(Of ISessionRepository)() Then
                Dim sessionRepo As New SessionRepository()
                container.RegisterInstance(Of ISessionRepository)(sessionRepo)
            End If

            ' Registrar PermissionService
            Console.WriteLine("DependencyContainer.ConfigureAuthenticationServices: Registrando PermissionService...")
            If Not container.IsRegistered(Of PermissionService)() Then
                Dim dbService As DatabaseConnectionService = container.Resolve(Of DatabaseConnectionService)()
                Dim permService As New PermissionService(dbService)
                container.RegisterInstance(Of PermissionService)(permService)
            End If

            Console.WriteLine("DependencyContainer.ConfigureAuthenticationServices: Configuración completada")

        Catch ex As Exception
            Console.WriteLine($"DependencyContainer.ConfigureAuthenticationServices: Error - {ex.Message}")
            Console.WriteLine($"DependencyContainer.ConfigureAuthenticationServices: StackTrace - {ex.StackTrace}")
            Throw
        End Try
    End Sub
End Class
