' Stand-in for the Windows Media Player ActiveX control (there is no COM here). It decodes and
' draws nothing: setting URL reads the media's length with TagLibSharp, and the play position
' runs in real time while playing.
Namespace WMPLib

    Public Enum WMPPlayState
        wmppsStopped = 1
        wmppsPlaying = 3
    End Enum

    Public Class WMPMedia
        ''' <summary>
        ''' Seconds; 0 while no media is open or when the file could not be read.
        ''' </summary>
        Public Property duration As Double
    End Class

    Public Class WMPControls
        Private ReadOnly _media As WMPMedia
        Private _position As Double
        Private _startTime As DateTime
        Private _playing As Boolean

        Public Sub New(ByVal media As WMPMedia)
            _media = media
        End Sub

        Public Sub play()
            _startTime = DateTime.Now
            _playing = True
        End Sub

        Public Sub [stop]()
            _position = 0
            _playing = False
        End Sub

        Public Property currentPosition As Double
            Get
                If Not _playing Then Return _position
                Return Math.Min(_position + (DateTime.Now - _startTime).TotalSeconds, _media.duration)
            End Get
            Set(ByVal value As Double)
                _position = value
                _startTime = DateTime.Now
            End Set
        End Property

        ''' <summary>
        ''' Playing until the position reaches the duration.
        ''' </summary>
        Public ReadOnly Property State As WMPPlayState
            Get
                If _playing AndAlso currentPosition < _media.duration Then Return WMPPlayState.wmppsPlaying
                Return WMPPlayState.wmppsStopped
            End Get
        End Property
    End Class

End Namespace

Namespace AxWMPLib

    Public Class _WMPOCXEvents_ClickEvent
    End Class

    Public Class AxWindowsMediaPlayer
        Inherits Control
        Implements ISupportInitialize

        Private _URL As String = ""

        Public Event ClickEvent(ByVal sender As Object, ByVal e As _WMPOCXEvents_ClickEvent)

        Public Property OcxState As AxHost.State
        Public Property stretchToFit As Boolean
        Public ReadOnly Property currentMedia As New WMPLib.WMPMedia
        Public ReadOnly Property Ctlcontrols As New WMPLib.WMPControls(currentMedia)

        Public ReadOnly Property playState As WMPLib.WMPPlayState
            Get
                Return Ctlcontrols.State
            End Get
        End Property

        ''' <summary>
        ''' Opens the file and reads its length; "" closes.
        ''' </summary>
        Public Property URL As String
            Get
                Return _URL
            End Get
            Set(ByVal value As String)
                Ctlcontrols.stop()
                _URL = value
                currentMedia.duration = 0
                If value = "" Then Return
                ' TagLibSharp doesn't know .vob by its extension; a VOB is an MPEG program stream.
                Dim mimeType As String = Nothing
                If IO.Path.GetExtension(value).ToLower() = ".vob" Then mimeType = "taglib/mpg"
                Try
                    Using f As TagLib.File = TagLib.File.Create(value, mimeType, TagLib.ReadStyle.Average)
                        currentMedia.duration = f.Properties.Duration.TotalSeconds
                    End Using
                Catch ex As Exception
                    Console.WriteLine("media open error:" & ex.Message)
                End Try
            End Set
        End Property

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            RaiseEvent ClickEvent(Me, New _WMPOCXEvents_ClickEvent())
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
