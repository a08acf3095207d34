''' <summary>
''' Converts between sample positions, beat positions and tempo for a MIDI timeline. It uses either
''' one fixed BPM or a piecewise tempo map built from the Tempo events in TempoEvents. TempoChanged,
''' called by Init, turns those events into an array of TempoRegion spans and publishes it under the
''' shared lock. The lookup methods find the region that contains a position and apply that region's
''' BPM linearly from its start. Callers can pass a region index by reference as a cursor, so
''' lookups that move forward resume from the last region instead of rescanning.
''' </summary>
Public Class MidiClock

    ''' <summary>
    ''' Source of the tempo map: only events of type Tempo are used, with FloatData read as the BPM
    ''' and BeatN as the start beat, and they must be in ascending beat order for the regions to
    ''' line up.
    ''' </summary>
    Public TempoEvents As List(Of MidiEvent)
    Public SampleRate As Integer
    Public BPM As Double = 60

    ''' <summary>
    ''' Lock object handed in by the constructor and shared with its owner; it guards the mode flag
    ''' and the swap of the tempo map together with its last index.
    ''' </summary>
    Dim wLock As Object 'shared
    ''' <summary>
    ''' Starts True, so until it is switched off and TempoChanged is run, no map exists and every
    ''' query uses BPM.
    ''' </summary>
    Private wSingleBPM_Mode As Boolean = True

    ''' <summary>
    ''' Regions are contiguous: each region's end sample and end beat equal the next region's start
    ''' values, and both bounds are inclusive.
    ''' </summary>
    Private wTempoMap() As TempoRegion
    ''' <summary>
    ''' Index of the last region, not a count; -1 means the map is empty.
    ''' </summary>
    Private TotalTempoMaps As Integer

    Public Class TempoRegion
        Public StartSampleN As Long 'inclusive
        Public EndSampleN As Long 'inclusive
        Public BPM As Double
        Public StartBeatN As Double
        Public EndBeatN As Double
    End Class

    Public Sub New(ByRef Lock As Object)
        wLock = Lock
        SampleRate = AE.SampleRate
    End Sub

    ''' <summary>
    ''' In map mode returns the stored region itself; in single-BPM mode builds a new region on each
    ''' call, spanning from zero to a fixed large end at the current BPM, so edits to it are not
    ''' kept.
    ''' </summary>
    Default Public ReadOnly Property TempoMap(ByVal Index As Integer) As TempoRegion
        Get
            If wSingleBPM_Mode = False Then
                Return wTempoMap(Index)
            Else
                Dim TT As New TempoRegion
                With TT
                    .BPM = BPM
                    .StartSampleN = 0
                    .EndSampleN = 4294967296L
                    .StartBeatN = 0
                    .EndBeatN = 2147483648.0
                End With
                Return TT
            End If
        End Get
    End Property

    Public Property SingleBPM_Mode As Boolean
        Get
            SyncLock wLock
                Return wSingleBPM_Mode
            End SyncLock
        End Get
        Set(ByVal value As Boolean)
            SyncLock wLock
                wSingleBPM_Mode = value
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' In map mode the last region runs on to the end, so its BPM is the tempo after the final
    ''' tempo change.
    ''' </summary>
    Public Function GetLastTempoBPM() As Double
        SyncLock wLock
            If wSingleBPM_Mode = True Then
                Return BPM
            Else
                Return wTempoMap(TotalTempoMaps).BPM
            End If
        End SyncLock
    End Function

    ''' <summary>
    ''' PrevUsedTempoMap is both an input hint and an output: it is set to the index of the region
    ''' that held BeatN, so the next call can start there; an index past the end is reset to 0.
    ''' </summary>
    Public Function GetSample_From_BeatN(ByVal BeatN As Double, Optional ByRef PrevUsedTempoMap As Integer = 0) As Long
        If TempoEvents Is Nothing Or SingleBPM_Mode = True Then 'single tempo
            ' Samples per beat is SampleRate / (BPM / 60): at 48000 Hz and 120 BPM that is 24000,
            ' so beat 3 gives 72000, and the Double is rounded to the nearest Long on return.
            Return SampleRate / (BPM / 60) * BeatN
        ElseIf PrevUsedTempoMap > TotalTempoMaps Then
            PrevUsedTempoMap = 0
        End If

        ' If the hinted region still holds BeatN the result comes straight from it; otherwise a
        ' later beat is searched for forward from the next region, and an earlier beat is searched
        ' for from region 0.
        With wTempoMap(PrevUsedTempoMap)
            If .StartBeatN <= BeatN And .EndBeatN >= BeatN Then
                Return .StartSampleN + SampleRate / (.BPM / 60) * (BeatN - .StartBeatN)
            ElseIf BeatN > wTempoMap(PrevUsedTempoMap).EndBeatN Then
                PrevUsedTempoMap = SetPosition(BeatN, PrevUsedTempoMap + 1)
            Else
                PrevUsedTempoMap = SetPosition(BeatN)
            End If
        End With
        ' A failed search leaves the cursor at 0, so a later call with the same variable starts
        ' from a valid index.
        If PrevUsedTempoMap = -1 Then
            PrevUsedTempoMap = 0
            Throw New Exception("MidiClock::GetSample_From_BeatN - Position not found")
        End If
        With wTempoMap(PrevUsedTempoMap)
            If .StartBeatN <= BeatN And .EndBeatN >= BeatN Then
                Return .StartSampleN + SampleRate / (.BPM / 60) * (BeatN - .StartBeatN)
            Else
                Throw New Exception("MidiClock::GetSample_From_BeatN - Position not found")
            End If
        End With
    End Function


    ''' <summary>
    ''' Same cursor scheme as GetSample_From_BeatN, but keyed on sample position, so the Long
    ''' overload of SetPosition is chosen.
    ''' </summary>
    Public Function GetTempo_At_SampleN(ByVal SampleN As Long, ByRef PrevUsedTempoMap As Integer) As Double
        If TempoEvents Is Nothing Or SingleBPM_Mode = True Then
            Return BPM
        ElseIf PrevUsedTempoMap > TotalTempoMaps Then
            PrevUsedTempoMap = 0
        End If

        If wTempoMap(PrevUsedTempoMap).StartSampleN <= SampleN And wTempoMap(PrevUsedTempoMap).EndSampleN >= SampleN Then
            Return wTempoMap(PrevUsedTempoMap).BPM
        ElseIf SampleN > wTempoMap(PrevUsedTempoMap).EndSampleN Then
            PrevUsedTempoMap = SetPosition(SampleN, PrevUsedTempoMap + 1)
        Else
            PrevUsedTempoMap = SetPosition(SampleN)
        End If

        With wTempoMap(PrevUsedTempoMap)
            If .StartSampleN <= SampleN And .EndSampleN >= SampleN Then
                Return .BPM
            Else
                Throw New Exception("MidiClock::GetTempo_At_SampleN - Position not found")
            End If
        End With

    End Function

    ''' <summary>
    ''' Beat-keyed twin of GetTempo_At_SampleN; a failed search resets the cursor to 0 and throws.
    ''' </summary>
    Public Function GetTempo_At_BeatN(ByVal BeatN As Double, ByRef PrevUsedTempoMap As Integer) As Double
        If TempoEvents Is Nothing Or SingleBPM_Mode = True Then
            Return BPM
        ElseIf PrevUsedTempoMap > TotalTempoMaps Then
            PrevUsedTempoMap = 0
        End If

        If wTempoMap(PrevUsedTempoMap).StartBeatN <= BeatN And wTempoMap(PrevUsedTempoMap).EndBeatN >= BeatN Then
            Return wTempoMap(PrevUsedTempoMap).BPM
        ElseIf BeatN > wTempoMap(PrevUsedTempoMap).EndBeatN Then
            PrevUsedTempoMap = SetPosition(BeatN, PrevUsedTempoMap + 1)
        Else
            PrevUsedTempoMap = SetPosition(BeatN)
        End If
        If PrevUsedTempoMap = -1 Then
            PrevUsedTempoMap = 0
            Throw New Exception("MidiClock::GetTempo_At_BeatN - Position not found")
        End If

        With wTempoMap(PrevUsedTempoMap)
            If .StartBeatN <= BeatN And .EndBeatN >= BeatN Then
                Return .BPM
            Else
                Throw New Exception("MidiClock::GetTempo_At_BeatN - Position not found")
            End If
        End With
    End Function


    ''' <summary>
    ''' Inverse of GetSample_From_BeatN: the beats elapsed in a region are (SampleN - StartSampleN)
    ''' divided by samples per beat, added to the region's StartBeatN.
    ''' </summary>
    Public Function GetBeatN_From_Sample(ByVal SampleN As Long, Optional ByRef PrevUsedTempoMap As Integer = 0) As Double
        If TempoEvents Is Nothing Or SingleBPM_Mode = True Then 'single tempo
            ' Example: at 48000 Hz and 120 BPM, sample 36000 is 36000 / 24000 = 1.5 beats.
            Return SampleN / (SampleRate / (BPM / 60))
        ElseIf PrevUsedTempoMap > TotalTempoMaps Then
            PrevUsedTempoMap = 0
        End If

        If wTempoMap(PrevUsedTempoMap).StartSampleN <= SampleN And wTempoMap(PrevUsedTempoMap).EndSampleN >= SampleN Then
            With wTempoMap(PrevUsedTempoMap)
                Return (SampleN - .StartSampleN) / (SampleRate / (.BPM / 60)) + .StartBeatN
            End With
        ElseIf SampleN > wTempoMap(PrevUsedTempoMap).EndSampleN Then
            PrevUsedTempoMap = SetPosition(SampleN, PrevUsedTempoMap + 1)
        Else
            PrevUsedTempoMap = SetPosition(SampleN)
        End If

        With wTempoMap(PrevUsedTempoMap)
            If .StartSampleN <= SampleN And .EndSampleN >= SampleN Then
                Return (SampleN - .StartSampleN) / (SampleRate / (.BPM / 60)) + .StartBeatN
            Else
                Throw New Exception("MidiClock::GetBeatN_From_Sample - Position not found")
            End If
        End With
    End Function

    ''' <summary>
    ''' Clears the last index before rebuilding; in single-BPM mode TempoChanged returns at once and
    ''' the index stays -1.
    ''' </summary>
    Public Sub Init(ByVal SamplePos As Long)
        TotalTempoMaps = -1
        TempoChanged()
        SetPosition(SamplePos)
    End Sub

#Region "Dont Need To Override"
    Public Sub Start()

    End Sub

    Public Sub [Stop]()

    End Sub

    ''' <summary>
    ''' Linear scan of regions StartI through EndI (EndI -1 means up to the last region), returning
    ''' the first index whose inclusive sample range holds SamplePos, or -1; a position on a shared
    ''' boundary matches the earlier region when the scan starts before it.
    ''' </summary>
    Public Function SetPosition(ByVal SamplePos As Long, Optional ByVal StartI As Integer = 0, Optional ByVal EndI As Integer = -1) As Integer
        If EndI = -1 Then EndI = TotalTempoMaps
        For i As Integer = StartI To EndI
            With wTempoMap(i)
                If .StartSampleN <= SamplePos And .EndSampleN >= SamplePos Then
                    Return i
                End If
            End With
        Next
        Return -1

    End Function

    ''' <summary>
    ''' Beat overload of the same scan; a Double argument selects it, so callers passing BeatN get
    ''' beat bounds compared.
    ''' </summary>
    Public Function SetPosition(ByVal BeatN As Double, Optional ByVal StartI As Integer = 0, Optional ByVal EndI As Integer = -1) As Integer
        If EndI = -1 Then EndI = TotalTempoMaps
        For i As Integer = StartI To EndI
            With wTempoMap(i)
                If .StartBeatN <= BeatN And .EndBeatN >= BeatN Then
                    Return i
                End If
            End With
        Next
        Return -1
    End Function

    ''' <summary>
    ''' A region's end is only known when the next Tempo event is seen, so the previous region is
    ''' closed each time a new one is opened.
    ''' </summary>
    Public Sub TempoChanged()
        If wSingleBPM_Mode = True Then Exit Sub
        Dim PrevTempo As TempoRegion = Nothing
        Dim PrevTempoEndTime As Long = 0

        ' Only reached with map mode on; a missing or empty event list is treated as an error
        ' rather than an empty map.
        If wSingleBPM_Mode = False And (TempoEvents Is Nothing OrElse TempoEvents.Count = 0) Then
            Throw New Exception("MidiClock::UpdateTempoList - Empty tempo list")
        End If

        ' T holds only the tempo regions, in order, and is trimmed to their count after the loop.
        Dim T(TempoEvents.Count - 1) As TempoRegion
        Dim N As Integer = 0
        For i As Integer = 0 To TempoEvents.Count - 1
            With TempoEvents(i)
                If .EventType = MidiEvent.MidiEvent_Type.Tempo Then

                    If PrevTempo IsNot Nothing Then
                        PrevTempo.EndBeatN = .BeatN
                        Dim BeatDelta As Double = .BeatN - PrevTempo.StartBeatN
                        Dim SampleDelta As Long
                        ' 60 / BPM * SampleRate is samples per beat: a region at 120 BPM from beat
                        ' 0 to beat 4 at 48000 Hz spans 4 * 24000 = 96000 samples, so the next
                        ' region starts at sample 96000.
                        SampleDelta = BeatDelta * (60 / PrevTempo.BPM * SampleRate)
                        PrevTempo.EndSampleN = SampleDelta + PrevTempo.StartSampleN

                        PrevTempoEndTime = PrevTempo.EndSampleN
                    End If
                    Dim NewTempo As New TempoRegion
                    ' The first region starts at sample 0; each later one starts at the previous
                    ' region's computed end sample.
                    NewTempo.StartSampleN = PrevTempoEndTime
                    NewTempo.BPM = .FloatData
                    NewTempo.StartBeatN = .BeatN

                    PrevTempo = NewTempo
                    T(N) = NewTempo
                    N += 1
                End If
            End With
        Next i
        ' With no Tempo events at all this yields an empty array and a last index of -1.
        ReDim Preserve T(N - 1)

        ' The final region has no following event, so it gets a fixed large end beat, and its end
        ' sample is derived from that at its own BPM.
        If PrevTempo IsNot Nothing Then
            PrevTempo.EndBeatN = 2147483648.0
            Dim BeatDelta As Double = PrevTempo.EndBeatN - PrevTempo.StartBeatN
            Dim SampleDelta As Long
            SampleDelta = BeatDelta * (60 / PrevTempo.BPM * SampleRate)
            PrevTempo.EndSampleN = SampleDelta + PrevTempo.StartSampleN

        End If

        ' The array and its last index are published together in one locked step, so readers
        ' holding the lock never see an index that does not match the array.
        SyncLock wLock
            TotalTempoMaps = T.Count - 1
            wTempoMap = T
        End SyncLock

    End Sub
#End Region


End Class
