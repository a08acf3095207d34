''' <summary>
''' Holds a cursor position in beats, converted to samples through GetSample_From_BeatN, and
''' announces every change through PositionChanged.
''' </summary>
Public Class PlaybackCursor

    Protected wPosition As Double

    Public Project As ProjectClass

    Public Event PositionChanged(ByVal NewPos As Double, ByVal PlayerChange As Boolean)
    Protected Sub RaiseEvent_PositionChanged(ByVal NewPos As Double, ByVal PlayerChange As Boolean)
        RaiseEvent PositionChanged(NewPos, PlayerChange)
    End Sub

    Public Sub SetPosition(ByVal NewPos As Double)
        ' Moves are ignored while playing or recording, and negative values clamp to 0. The event
        ' is raised with PlayerChange False.
        If Project.IsPlayingOrRecording = False Then
            If NewPos < 0 Then NewPos = 0
            wPosition = NewPos
            RaiseEvent PositionChanged(NewPos, False)
        End If
    End Sub

    Public ReadOnly Property Position() As Double
        Get
            Return wPosition
        End Get
    End Property

    Public ReadOnly Property PositionSECS() As Double
        Get
            ' Converts the beat position to samples and then to seconds, so 88200 samples at 44100
            ' Hz gives 2.0.
            Return Project.AudioEngine.MidiClock.GetSample_From_BeatN(wPosition, 0) / AudioEngine.AE.SampleRate
        End Get
    End Property

    Public Sub New(ByVal wProject As ProjectClass)
        Project = wProject
    End Sub

End Class
