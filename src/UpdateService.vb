' Puts an update provider behind a lazily created shared instance, with one method to check for
' updates and one to apply them, each retrying calls that throw. Each method moves CurrentState
' through UpdateState values, and every real change raises StateChanged with the message of the
' stored LastResult. A check replaces LastResult with its outcome. Applying overwrites LastResult
' only when every attempt throws.
Imports System.Threading.Tasks

''' <summary>
''' Servicio para gestionar actualizaciones del sistema
''' </summary>
Public Class UpdateService


    Private Shared _instance As UpdateService
    Private _provider As IUpdateProvider
    Private _lastResult As UpdateCheckResult
    ''' <summary>
    ''' Counts total attempts, not extra ones: with 2 the provider is called at most twice, with one
    ''' 2500 ms wait between calls.
    ''' </summary>
    Private Const MaxRetries As Integer = 2
    Private Const RetryDelayMs As Integer = 2500
    Private Shared ReadOnly _lock As New Object()
    Public Event StateChanged As EventHandler(Of UpdateStateChangedEventArgs)

    Private _currentState As UpdateState = UpdateState.Idle

    Public Sub New(Optional provider As IUpdateProvider = Nothing)
        _provider = If(provider, New ApiUpdateProvider())
    End Sub

    Public Shared ReadOnly Property Instance As UpdateService
        Get
            ' The outer check skips the lock once the instance exists; the inner check stops two
            ' threads that both saw Nothing from each creating one.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New UpdateService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    Public Property CurrentState As UpdateState
        Get
            Return _currentState
        End Get
        Private Set(value As UpdateState)
            ' Assigning the current state again raises no event, so calling ResetState while
            ' already Idle notifies nobody.
            If _currentState = value Then Return
            _currentState = value
            ' The message is read at the moment of change, so the Checking event still carries the
            ' previous result's message, because _lastResult is cleared only after it.
            RaiseEvent StateChanged(Me, New UpdateStateChangedEventArgs(value, If(_lastResult IsNot Nothing, _lastResult.Message, Nothing)))
        End Set
    End Property

    Public ReadOnly Property LastResult As UpdateCheckResult
        Get
            Return _lastResult
        End Get
    End Property

    Public Sub ResetState()
        CurrentState = UpdateState.Idle
    End Sub

    Public Async Function CheckForUpdateAsync() As Task(Of UpdateCheckResult)
        CurrentState = UpdateState.Checking
        _lastResult = Nothing

        ' Connectivity and provider capability are checked once, before any attempt; either
        ' failure returns an error result with no retry.
        If Not InternetConnectionService.Instance.VerificarYActualizarEstado() Then
            _lastResult = UpdateCheckResult.CreateError("Sin conexión a internet. Revisa tu conexión.")
            CurrentState = UpdateState.Error
            Return _lastResult
        End If

        If Not _provider.CanCheck() Then
            _lastResult = UpdateCheckResult.CreateError("No se puede comprobar actualizaciones en este modo de ejecución.")
            CurrentState = UpdateState.Error
            Return _lastResult
        End If

        Dim lastEx As Exception = Nothing
        For attempt = 1 To MaxRetries
            Try
                _lastResult = Await _provider.CheckForUpdateAsync()
                If _lastResult.IsUpdateAvailable Then
                    CurrentState = UpdateState.UpdateAvailable
                Else
                    CurrentState = UpdateState.NoUpdate
                End If

                Return _lastResult
            Catch ex As Exception
                lastEx = ex
            End Try
            ' Waits only between attempts, never after the last one; reaching this line means the
            ' attempt threw, because success returns earlier.
            If attempt < MaxRetries AndAlso lastEx IsNot Nothing Then
                Await Task.Delay(RetryDelayMs)
            End If
        Next

        ' Reached only after every attempt threw; the text uses the last exception's message.
        _lastResult = UpdateCheckResult.CreateError($"Error comprobando actualizaciones: {If(lastEx IsNot Nothing, lastEx.Message, "Error desconocido")}")
        CurrentState = UpdateState.Error
        Return _lastResult
    End Function

    Public Async Function ApplyUpdateAsync() As Task(Of Boolean)
        CurrentState = UpdateState.Updating

        Dim lastEx As Exception = Nothing
        For attempt = 1 To MaxRetries
            Try
                ' A False result is not retried: state returns to Idle at once, and LastResult is
                ' left as it was. Only exceptions lead to another attempt.
                Dim success = Await _provider.ApplyUpdateAsync()
                If success Then
                    CurrentState = UpdateState.RestartRequired
                    Return True
                Else
                    CurrentState = UpdateState.Idle
                    Return False
                End If
            Catch ex As Exception
                lastEx = ex
            End Try
            If attempt < MaxRetries AndAlso lastEx IsNot Nothing Then
                Await Task.Delay(RetryDelayMs)
            End If
        Next

        ' Storing the failure here lets the Error event and later LastResult readers see why
        ' applying failed.
        _lastResult = UpdateCheckResult.CreateError($"Error aplicando actualización: {If(lastEx IsNot Nothing, lastEx.Message, "Error desconocido")}")
        CurrentState = UpdateState.Error
        Return False
    End Function
End Class


''' <summary>
''' Argumentos para el evento de cambio de estado de actualización.
''' </summary>
Public Class UpdateStateChangedEventArgs
    Inherits EventArgs
    Public Property State As UpdateState
    Public Property Message As String
    Public Sub New(state As UpdateState, Optional message As String = Nothing)
        Me.State = state
        Me.Message = message
    End Sub
End Class
