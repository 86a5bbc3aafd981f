' Stand-in for AxWMPLib (the Windows Media Player ActiveX control wrapper): AxWindowsMediaPlayer and its
' PlayStateChange / MediaError event arguments, with only the members FrmIntro uses. COM can't be had,
' so this is a plain black control: it decodes no video, it reports the play states a player gives
' for the URL it is handed (a missing file raises MediaError).
Namespace Global.AxWMPLib
    Public Class _WMPOCXEvents_PlayStateChangeEvent
        Public newState As Integer
        Public Sub New(newState As Integer)
            Me.newState = newState
        End Sub
    End Class

    Public Class _WMPOCXEvents_MediaErrorEvent
        Public pMediaObject As Object
        Public Sub New(pMediaObject As Object)
            Me.pMediaObject = pMediaObject
        End Sub
    End Class

    Public Delegate Sub _WMPOCXEvents_PlayStateChangeEventHandler(sender As Object, e As _WMPOCXEvents_PlayStateChangeEvent)
    Public Delegate Sub _WMPOCXEvents_MediaErrorEventHandler(sender As Object, e As _WMPOCXEvents_MediaErrorEvent)

    Public Class AxWindowsMediaPlayer
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize

        Public Event PlayStateChange As _WMPOCXEvents_PlayStateChangeEventHandler
        Public Event MediaError As _WMPOCXEvents_MediaErrorEventHandler

        Public Property OcxState As System.Windows.Forms.AxHost.State
        Public Property uiMode As String = "full"
        Public Property stretchToFit As Boolean
        Public Property enableContextMenu As Boolean = True

        Private _url As String = ""
        Public Property URL As String
            Get
                Return _url
            End Get
            Set(value As String)
                If _url <> "" Then Estado(1)
                _url = If(value, "")
                If _url = "" Then Return
                If IsHandleCreated Then
                    BeginInvoke(New Action(AddressOf Reproducir))
                Else
                    AddHandler HandleCreated, AddressOf Al_Crear
                End If
            End Set
        End Property

        Public Sub New()
            BackColor = System.Drawing.Color.Black
        End Sub

        Private Sub Al_Crear(sender As Object, e As EventArgs)
            RemoveHandler HandleCreated, AddressOf Al_Crear
            BeginInvoke(New Action(AddressOf Reproducir))
        End Sub

        ' Transitioning (9), then Playing (3) when the file is there.
        Private Sub Reproducir()
            If _url = "" Then Return
            Estado(9)
            If IO.File.Exists(_url) Then
                Estado(3)
            Else
                RaiseEvent MediaError(Me, New _WMPOCXEvents_MediaErrorEvent(_url))
                Estado(10)
            End If
        End Sub

        Private Sub Estado(nuevo As Integer)
            RaiseEvent PlayStateChange(Me, New _WMPOCXEvents_PlayStateChangeEvent(nuevo))
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
