''' <summary>
''' One audio clip on a track: the part of FilePath from StartSampleMS to EndSampleMS, placed at
''' BeatPos on the timeline. Fades are set in beats; AudioEventsData converts them to
''' milliseconds before playback. Gain is in dB.
''' </summary>
Public Class WaveEventClass
    Implements IComparable(Of WaveEventClass)
    Implements ICloneable

    Public ID As Long
    Public Title As String
    Public FilePath As String
    Public BeatPos As Double
    ''' <summary>
    ''' Start and end of the played part, in milliseconds from the start of the file.
    ''' </summary>
    Public StartSampleMS As Double
    Public EndSampleMS As Double
    Public Gain As Double
    Public FadeIN_LengthBeats As Double
    Public FadeOUT_LengthBeats As Double
    Public FadeIN_LengthMS As Double
    Public FadeOUT_LengthMS As Double
    <Xml.Serialization.XmlIgnore()>
    Public Selected As Boolean

    ''' <summary>
    ''' The played length, EndSampleMS - StartSampleMS.
    ''' </summary>
    Public ReadOnly Property LengthMS() As Double
        Get
            Return EndSampleMS - StartSampleMS
        End Get
    End Property

    ''' <summary>
    ''' The beat where the clip ends: its start sample plus LengthMS, mapped back to beats. For a
    ''' single tempo of 120 BPM, a clip at beat 4 lasting 1000 ms ends at beat 6.
    ''' </summary>
    Public Function GetEndBeatN(ByVal Clock As MidiClock, Optional ByRef PrevUsedTempoMap As Integer = 0) As Double
        Dim StartSampleN As Long = Clock.GetSample_From_BeatN(BeatPos, PrevUsedTempoMap)
        Return Clock.GetBeatN_From_Sample(StartSampleN + CLng(LengthMS * Clock.SampleRate / 1000), PrevUsedTempoMap)
    End Function

    ''' <summary>
    ''' Orders clips by BeatPos, the order AudioEventsData's playback scan relies on.
    ''' </summary>
    Public Function CompareTo(ByVal other As WaveEventClass) As Integer Implements IComparable(Of WaveEventClass).CompareTo
        Return Me.BeatPos.CompareTo(other.BeatPos)
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

End Class
