' Stand-in for Windows Media Player (WMPLib), a host program: there is no sound card here. It
' plays silently on a clock: while playing, the position advances with wall time times the rate,
' and at the end of the media it stops. The duration is read from the file itself: audio through
' the served TagLibSharp package, MIDI files through the MIDI library in Midi.vb.
Imports System.IO
Imports Toub.Sound.Midi

Namespace WMPLib

    ''' <summary>
    ''' Only the stopped, paused and playing states exist here. Windows Media Player's enum also has
    ''' other states, such as media ended, transitioning and ready, which this player never reports.
    ''' </summary>
    Public Enum WMPPlayState
        wmppsStopped = 1
        wmppsPaused = 2
        wmppsPlaying = 3
    End Enum

    Public Class WindowsMediaPlayer
        Private ReadOnly clock As New Diagnostics.Stopwatch
        Private startPosition As Double
        Private state As WMPPlayState = WMPPlayState.wmppsStopped
        Private mediaUrl As String = ""

        Public ReadOnly Property controls As New PlayerControls(Me)
        Public ReadOnly Property settings As New PlayerSettings(Me)
        Public ReadOnly Property currentMedia As Media

        ''' <summary>Setting it stops the player and loads that file; "" or a missing file loads nothing.</summary>
        Public Property URL As String
            Get
                Return mediaUrl
            End Get
            Set(ByVal value As String)
                ' Setting the URL here leaves the player stopped. Windows Media Player, with its
                ' default autoStart setting, starts playing new media as soon as its URL is set.
                SetState(WMPPlayState.wmppsStopped, 0)
                mediaUrl = value
                _currentMedia = Nothing
                If Not File.Exists(value) Then Return
                Try
                    If Path.GetExtension(value).ToLower().StartsWith(".mid") Then
                        _currentMedia = New Media(MidiSequence.Import(value).Seconds())
                    Else
                        _currentMedia = New Media(TagLib.File.Create(value).Properties.Duration.TotalSeconds)
                    End If
                Catch ex As Exception
                End Try
            End Set
        End Property

        Public ReadOnly Property playState As WMPPlayState
            Get
                Position()
                Return state
            End Get
        End Property

        Friend Function Position() As Double
            If state <> WMPPlayState.wmppsPlaying Then Return startPosition
            Dim now As Double = startPosition + clock.Elapsed.TotalSeconds * settings.rate
            SetState(state, now)
            Return startPosition
        End Function

        Friend Sub SetState(ByVal newState As WMPPlayState, ByVal newPosition As Double)
            If newState = WMPPlayState.wmppsPlaying AndAlso _currentMedia Is Nothing Then Return
            If _currentMedia IsNot Nothing AndAlso newPosition >= _currentMedia.duration Then
                newState = WMPPlayState.wmppsStopped
                newPosition = 0
            End If
            state = newState
            startPosition = newPosition
            clock.Restart()
        End Sub
    End Class

    Public Class PlayerControls
        Private ReadOnly player As WindowsMediaPlayer

        Friend Sub New(ByVal player As WindowsMediaPlayer)
            Me.player = player
        End Sub

        Public Property currentPosition As Double
            Get
                Return player.Position()
            End Get
            Set(ByVal value As Double)
                player.SetState(player.playState, value)
            End Set
        End Property

        Public Sub play()
            player.SetState(WMPPlayState.wmppsPlaying, player.Position())
        End Sub

        Public Sub pause()
            If player.playState = WMPPlayState.wmppsPlaying Then player.SetState(WMPPlayState.wmppsPaused, player.Position())
        End Sub

        Public Sub [stop]()
            player.SetState(WMPPlayState.wmppsStopped, 0)
        End Sub
    End Class

    Public Class PlayerSettings
        Private ReadOnly player As WindowsMediaPlayer
        Private speed As Double = 1

        Friend Sub New(ByVal player As WindowsMediaPlayer)
            Me.player = player
        End Sub

        Public Property volume As Integer = 50

        Public Property rate As Double
            Get
                Return speed
            End Get
            Set(ByVal value As Double)
                Dim position As Double = player.Position()
                speed = value
                player.SetState(player.playState, position)
            End Set
        End Property
    End Class

    Public Class Media
        Friend Sub New(ByVal duration As Double)
            Me.duration = duration
        End Sub

        Public ReadOnly Property duration As Double
    End Class

End Namespace
