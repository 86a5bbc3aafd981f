Option Compare Text

Imports System.Net.Http
Imports System.Text.Json

Public Class ServerTimeService
    Private Shared _instance As ServerTimeService
    Private ReadOnly _http As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(5)}
    Private Shared ReadOnly _lock As New Object()

    ''' <summary>
    ''' The instance is created lazily with double-checked locking, so all callers share one
    ''' HttpClient with a 5-second timeout.
    ''' </summary>
    Public Shared ReadOnly Property Instance As ServerTimeService
        Get
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New ServerTimeService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' When HayConexionInternet is set, this returns the server's UTC time converted to local time.
    ''' Any failure (timeout, missing "utc", bad format) or no connection falls back to the local
    ''' clock. .Result blocks the caller for up to the timeout.
    ''' </summary>
    Public Function ObtenerFechaSegura() As DateTime
        Try
            If HayConexionInternet Then
                Dim baseUrl As String = If(API_MODE = "Production", "https://api.timehub.example", "http://localhost:5258")
                Dim rawJson = _http.GetStringAsync($"{baseUrl}/api/v1/servertime").Result
                Using doc As JsonDocument = JsonDocument.Parse(rawJson)
                    Dim root = doc.RootElement
                    Dim utcStr = root.GetProperty("utc").GetString()
                    ' RoundtripKind keeps a trailing Z as Utc, so ToLocalTime actually converts
                    ' it.
                    Return DateTime.Parse(utcStr, Nothing, System.Globalization.DateTimeStyles.RoundtripKind).ToLocalTime()
                End Using
            End If
        Catch ex As Exception
            ' silent
        End Try
        Return DateTime.Now
    End Function
End Class
