Imports System.Net.NetworkInformation

''' <summary>
''' Singleton service para verificar conectividad a internet
''' </summary>
Public Class InternetConnectionService

    ' Singleton instance
    Private Shared _instance As InternetConnectionService
    ''' <summary>
    ''' Guards creation of the single instance.
    ''' </summary>
    Private Shared ReadOnly _lock As New Object()

    ' Lista de direcciones para verificar conectividad (DNS y hosts conocidos)
    Private Shared ReadOnly HostsVerificacion() As String = {"8.8.8.8", "1.1.1.1", "google.com"}

    ''' <summary>
    ''' Obtiene la instancia singleton
    ''' </summary>
    Public Shared ReadOnly Property Instance As InternetConnectionService
        Get
            ' The outer check skips locking once the instance exists. The inner check stops two
            ' threads that both got past the first check from each creating one.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New InternetConnectionService()
                    End If
                End SyncLock
            End If

            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Verifica la conectividad a internet y actualiza la variable global
    ''' </summary>
    ''' <returns>True si hay conexión, False si no</returns>
    Public Function VerificarYActualizarEstado() As Boolean
        ' Every exit path writes Variables_Generales.HayConexionInternet to the same value that is
        ' returned.
        Try
            ' Usar el servicio existente NetworkInterface
            If Not NetworkInterface.GetIsNetworkAvailable() Then
                ' With no network adapter up, it reports offline at once without pinging.
                Variables_Generales.HayConexionInternet = False
                Return False
            End If

            ' Intentar hacer ping a hosts conocidos
            For Each host In LocalConfigurationService.Instance.GetValue("HostVerificacionInternet", String.Join(",", HostsVerificacion)).ToString().Split(","c)
                Try
                    Using pingSender As New Ping()
                        ' "google.com" needs name resolution. If the ping throws, the loop moves
                        ' on to the next host.
                        Dim reply As PingReply = pingSender.Send(host, 2000) ' timeout 2 segundos

                        If reply.Status = IPStatus.Success Then
                            Variables_Generales.HayConexionInternet = True
                            Return True
                        End If
                    End Using
                Catch ex As Exception
                    ' Si falla uno, intenta con el siguiente
                    Continue For
                End Try
            Next

            ' Si ningún host respondió, probablemente no hay internet
            Variables_Generales.HayConexionInternet = False
            Return False

        Catch ex As Exception
            ' En caso de error general, marcar como sin conexión
            Variables_Generales.HayConexionInternet = False
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Retorna el estado actual de conexión
    ''' </summary>
    ''' <returns>True si hay conexión, False si no</returns>
    Public Function HayConexion() As Boolean
        ' Only reads the stored flag and does not probe the network.
        Return Variables_Generales.HayConexionInternet
    End Function

    ''' <summary>
    ''' Retorna un mensaje descriptivo del estado de conexión
    ''' </summary>
    ''' <returns>Mensaje para mostrar en UI</returns>
    Public Function ObtenerMensajeEstado() As String
        If Not HayConexion() Then
            Return "Internet: Sin conexión"
        End If

        Return "Internet: Conectado"
    End Function

End Class
