Imports System.ComponentModel
Imports System.Runtime.CompilerServices

''' <summary>
''' Configuración y bootstrapping de la aplicación
''' Se encarga de inicializar y configurar todas las dependencias
''' </summary>
Public Class CallaviaBootstrapper
    Private Shared _container As DependencyContainer
    Private Shared _isInitialized As Boolean = False

    ''' <summary>
    ''' Contenedor de dependencias
    ''' </summary>
    Public Shared ReadOnly Property Container As DependencyContainer
        Get
            If _container Is Nothing Then
                _container = New DependencyContainer()
            End If
            Return _container
        End Get
    End Property

    ''' <summary>
    ''' Indica si la aplicación ya fue inicializada
    ''' </summary>
    Public Shared ReadOnly Property IsInitialized As Boolean
        Get
            Return _isInitialized
        End Get
    End Property

    ''' <summary>
    ''' Inicializa la aplicación
    ''' </summary>
    Public Shared Sub Initialize()
        If Not _isInitialized Then
            Try
                ConfigureDependencies()
                InitializeServices()
                _isInitialized = True
            Catch ex As Exception
                Throw New InvalidOperationException("Error al inicializar la aplicación", ex)
            End Try
        End If
    End Sub

    Private Shared Sub ConfigureDependencies()
    End Sub

    Private Shared Sub InitializeServices()
    End Sub

    ''' <summary>
    ''' Libera los recursos de la aplicación
    ''' </summary>
    Public Shared Sub Shutdown()
        If _container IsNot Nothing Then
            _container.Clear()
            _container = Nothing
        End If
        _isInitialized = False
    End Sub

    ''' <summary>
    ''' Resuelve una dependencia registrada
    ''' </summary>
    Public Shared Function Resolve(Of T)() As T
        Return Container.Resolve(Of T)()
    End Function
End Class
