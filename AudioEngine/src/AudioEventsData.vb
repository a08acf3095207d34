' Mixes a list of timeline-positioned audio file clips into one two-channel float block on
' request, applying per-clip gain and linear fades. Clip positions are in beats, and MidiClock
' converts them to samples. Init or UnLockEventList sorts the editable list, copies it into a
' playback list, builds one file-reading connector per clip and seeks. RequestData_Internal walks
' the sorted playback list from a saved index and collects clips that overlap the requested block.
' It then reads, fades and sums each clip into Buffer, and drops clips whose end falls in the
' block. Edits go between LockEventList and UnLockEventList, and MidiClock must be set before
' Init.
Imports AudioEngine.AudioEngine
Imports AudioEngine.Functions
'''<summary>Class that provides Input-functions by reading AudioEvents objects. With this class you don't need to use the flow-arrangement model, because the class contains reading, fade functions, volume functions and everything. Instead you just call the RequestData function and you get audio data (without any special channel or inter-channel arrangement).</summary>
Public Class AudioEventsData
    Inherits DataFlow_ParentClass
    Implements iEventsCommonFunctions

    ''' <summary>
    ''' Editable clip list; AddEvent and RemoveEvent accept changes only while it is locked, and the
    ''' clip scan in RequestData_Internal reads PlaybackEventList instead.
    ''' </summary>
    Public EventsList As New List(Of WaveEventClass)
    ''' <summary>
    ''' Holds Clone results of EventsList made at Init and UnLockEventList, taken right after
    ''' sorting, so it is in time order for Seek and the early exit in RequestData_Internal.
    ''' </summary>
    Private PlaybackEventList As New List(Of WaveEventClass)
    Public MidiClock As MidiClock
    Public Bypass As Boolean
    Private SampleRate As Integer
    ''' <summary>
    ''' True while Buffer is known to hold only zeros, letting RequestData_Internal and
    ''' AddAudioDataToBuffer skip redundant clears.
    ''' </summary>
    Private BufferEmpty As Boolean
    Private wBufferSize As Integer
    Private EventListLocked As Boolean
    Private wMaxEventLengthID As Long
    Private wChannelLength As Double
    Private Initialized As Boolean = False

    ''' <summary>
    ''' Index into PlaybackEventList where the next clip scan starts; set by Seek and moved past
    ''' each clip added to ActiveEvents, so a clip is picked up once per pass.
    ''' </summary>
    Private PlayBack_SeekI As Integer
    ''' <summary>
    ''' One connector and file reader per clip ID, kept across list edits so an unchanged clip
    ''' reuses its objects.
    ''' </summary>
    Private EventObjs As New List(Of ActiveEventClass)
    ''' <summary>
    ''' Clips mixed into the current block; cleared by Seek and pruned once a clip's end is reached.
    ''' </summary>
    Private ActiveEvents As New List(Of ActiveEventClass)

    ''' <summary>
    ''' Linear search by clip ID; Nothing tells CreateEventObjs that an object must be built.
    ''' </summary>
    Private Function Get_EventObj(ByVal EventID As Long) As ActiveEventClass
        For Each E In EventObjs
            If E.EventID = EventID Then
                Return E
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Starts the clip connectors in order and stops at the first failure, copying its ErrorString.
    ''' </summary>
    Public Overrides Function Start() As Boolean
        Me.Started = True
        For Each N In Me.EventObjs
            If N.ConnectorOBJ.Start = False Then
                ErrorString = N.ConnectorOBJ.ErrorString
                Return False
            End If
        Next

        Return True
    End Function
    Public Overrides Function [Stop]() As Boolean
        Me.Started = False
        Return MyBase.Stop
    End Function
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        ' Every beat-to-sample conversion below needs MidiClock, so Init refuses to run without
        ' it.
        If Me.MidiClock Is Nothing Then Throw New Exception("AudioEventsData::Init - MidiClock not set")

        Me.SampleRate = EngineSampleRate
        Me.wBufferSize = BufferSize_Samples

        ' Sorting precedes the copy so the playback list is in time order.
        Me.EventsList.Sort()
        CalculateEventsFadeTime()
        CopyEventListToPlaybackList()


        ' Connectors are built and initialised before the seek, because Seek positions their file
        ' readers.
        If CreateEventObjs(EngineSampleRate, BufferSize_Samples, True) = False Then Return False

        Me.BufferEmpty = True
        ' Channel 0 fills the first BufferSize_Samples slots and channel 1 the next, matching the
        ' layout AddAudioDataToBuffer writes.
        ReDim Buffer(BufferSize_Samples * TotalChannels - 1)
        ' With -1 stored, a first request at sample 0 or later is rendered instead of being
        ' treated as a repeat.
        Me.LastRequestedSample = -1
        Me.Seek(StartSampleN)

        Me.Initialized = True

        Return True
    End Function
    Public Overrides Function Free(TemporaryRelease As Boolean) As Boolean
        Me.Initialized = False
        Return MyBase.Free(TemporaryRelease)
    End Function
    ''' <summary>
    ''' Builds a GeneralConnector fed by a FileInput for each clip ID not seen before, refreshes
    ''' every clip's positions and initialises each connector at its file start sample. In init mode
    ''' a connector failure aborts with its error; otherwise failures are ignored.
    ''' </summary>
    Private Function CreateEventObjs(ByVal EngineSampleRate As Integer, ByVal BufferSize_Samples As Integer, ByVal InitMode As Boolean) As Boolean
        For Each Event1 In Me.PlaybackEventList
            Dim ActiveEventO As ActiveEventClass = Get_EventObj(Event1.ID)
            If ActiveEventO Is Nothing Then
                ActiveEventO = New ActiveEventClass
                ActiveEventO.EventID = Event1.ID
                ActiveEventO.ConnectorOBJ = New GeneralConnector(EngineSampleRate)
                ActiveEventO.FileInputOBJ = New FileInput
                ActiveEventO.FileInputOBJ.FilePath = Event1.FilePath
                ActiveEventO.ConnectorOBJ.InputObj = ActiveEventO.FileInputOBJ
                Me.EventObjs.Add(ActiveEventO)
            End If

            Init_EventObj(Event1, ActiveEventO)

            If InitMode Then
                If ActiveEventO.ConnectorOBJ.Init(ActiveEventO.WaveStartSample, BufferSize_Samples, EngineSampleRate, True) = False Then
                    ErrorString = ActiveEventO.ConnectorOBJ.ErrorString
                    Return False
                End If
            Else
                ActiveEventO.ConnectorOBJ.Init(ActiveEventO.WaveStartSample, BufferSize_Samples, EngineSampleRate, True) 'Do not allow an error since we can not return one in a non-init mode scenario, also this part of the function is only called when data is currently being played
            End If
        Next

        ' Runs after the loop, so objects are released only for IDs absent from the new playback
        ' list.
        FreeUnusedEventsObjs()

        Return True
    End Function
    Public Function GetSelectedEventsIDs() As List(Of Long) Implements iEventsCommonFunctions.GetSelectedEventsIDs
        Dim R As New List(Of Long)
        For Each N In EventsList
            If N.Selected Then R.Add(N.ID)
        Next
        Return R
    End Function
    ''' <summary>
    ''' While locked, EventsList may change; nothing reaches playback until UnLockEventList.
    ''' </summary>
    Public Sub LockEventList() Implements iEventsCommonFunctions.LockEventList
        Me.EventListLocked = True
    End Sub
    Public Sub UnLockEventList() Implements iEventsCommonFunctions.UnLockEventList
        If EventListLocked Then 'If still locked
            CalculateEventsFadeTime()
            EventsList.Sort()
            ' Before Init there is no playback state to refresh, and Init does this work itself.
            If Me.Initialized Then
                ' Swapping the list, rebuilding connectors and reseeking run together under
                ' SyncLockOBJ, so they do not interleave with other code holding that lock.
                SyncLock Me.SyncLockOBJ
                    CopyEventListToPlaybackList()
                    CreateEventObjs(Me.SampleRate, Me.wBufferSize, False)
                    ' Reseeking at LastRequestedSample rebuilds PlayBack_SeekI and ActiveEvents
                    ' for the new list at the current position.
                    Me.Seek(Me.LastRequestedSample)
                End SyncLock
            End If

            CalculateMaxEventLength()
            Me.EventListLocked = False
        End If
    End Sub
    ''' <summary>
    ''' Turns beat-based fade lengths into milliseconds through the tempo map. Example: if the
    ''' fade's beats map to samples 192000 and 240000 at 48000 Hz, the fade lasts (240000 - 192000)
    ''' / 48000 * 1000 = 1000 ms.
    ''' </summary>
    Private Sub CalculateEventsFadeTime()
        With Me.MidiClock
            For Each Event1 In EventsList
                Dim CurSampleN As Long
                If Event1.FadeIN_LengthBeats > 0 Then
                    Event1.FadeIN_LengthMS = (.GetSample_From_BeatN(Event1.BeatPos + Event1.FadeIN_LengthBeats) - .GetSample_From_BeatN(Event1.BeatPos)) / .SampleRate * 1000
                Else
                    Event1.FadeIN_LengthMS = 0
                End If
                If Event1.FadeOUT_LengthBeats > 0 Then
                    ' The fade-out is measured backwards from the clip's end. The end sample is
                    ' converted back to a beat, and the fade spans the FadeOUT_LengthBeats beats
                    ' before it.
                    CurSampleN = .GetSample_From_BeatN(Event1.BeatPos) + Event1.LengthMS * .SampleRate / 1000
                    Dim CurBeatN As Double = .GetBeatN_From_Sample(CurSampleN)
                    Event1.FadeOUT_LengthMS = (.GetSample_From_BeatN(CurBeatN) - .GetSample_From_BeatN(CurBeatN - Event1.FadeOUT_LengthBeats)) / .SampleRate * 1000
                Else
                    Event1.FadeOUT_LengthMS = 0
                End If
            Next
        End With
    End Sub
    Private Sub CopyEventListToPlaybackList()
        Me.PlaybackEventList.Clear()
        For N1 = 0 To EventsList.Count - 1
            Me.PlaybackEventList.Add(EventsList(N1).Clone)
        Next
    End Sub
    ''' <summary>
    ''' Derives a clip's file-relative positions; adding SubSampleN to a timeline sample gives the
    ''' file sample. Example: a clip at timeline sample 96000 starting 500 ms into the file at 48000
    ''' Hz gives file start 24000 and SubSampleN -72000. Timeline sample 100000 then reads file
    ''' sample 28000.
    ''' </summary>
    Private Sub Init_EventObj(ByVal SrcEvent As WaveEventClass, ByRef EvObj As ActiveEventClass)
        Dim WaveStartSample As Long
        With MidiClock
            WaveStartSample = .GetSample_From_BeatN(SrcEvent.BeatPos)
            Dim DstEventStartSampleN As Integer = MS_to_Samples(SrcEvent.StartSampleMS)
            With EvObj
                .SubSampleN = -(WaveStartSample - DstEventStartSampleN)
                .EndSampleN = MS_to_Samples(SrcEvent.EndSampleMS)
                Dim FadeInLengthSamples As Long = MS_to_Samples(SrcEvent.FadeIN_LengthMS)
                Dim FadeOutLengthSamples As Long = MS_to_Samples(SrcEvent.FadeOUT_LengthMS)
                If FadeInLengthSamples > 0 Then
                    .FadeInEndSample = DstEventStartSampleN + FadeInLengthSamples
                Else
                    ' -1 disables the fade-in, since RequestData_Internal fades only when
                    ' FadeInEndSample is above 0.
                    .FadeInEndSample = -1
                End If
                If FadeOutLengthSamples > 0 Then
                    .FadeOutStartSample = .EndSampleN - FadeOutLengthSamples
                    .FadeOutAddFactor = 1 / FadeOutLengthSamples
                Else
                    ' Places the fade-out start past EndSampleN so it is never reached, because a
                    ' clip is dropped in the block where its end falls.
                    .FadeOutStartSample = .EndSampleN + 1000
                    .FadeOutAddFactor = 0
                End If
                ' Overwrites the field with the file start sample, not the timeline start computed
                ' above; clip span and fade-in progress are measured from it.
                .WaveStartSample = DstEventStartSampleN
                If FadeInLengthSamples > 0 Then
                    ' Per-sample step of the linear fade; a 1000-sample fade moves 0.001 per
                    ' sample.
                    .FadeInAddFactor = 1 / FadeInLengthSamples
                Else
                    .FadeInAddFactor = 0
                End If
                .GainFactor = dB_Functions.Get_Factor_from_dB(SrcEvent.Gain)
                ' Clears flags left from earlier playback so a reused object starts fresh.
                .Remove = False
                .JustAdded = False
            End With
        End With
    End Sub
    ''' <summary>
    ''' Finds the first clip that contains SampleN or starts at or after it, and leaves
    ''' PlayBack_SeekI there for the next scan.
    ''' </summary>
    Public Sub Seek(ByVal SampleN As Long)
        ActiveEvents.Clear()
        Me.PlayBack_SeekI = -1
        Dim N1 As Integer
        For N1 = 0 To Me.PlaybackEventList.Count - 1
            With Me.PlaybackEventList(N1)
                Dim CurStartSampleN As Long = Me.MidiClock.GetSample_From_BeatN(.BeatPos)
                ' A clip starting at or after SampleN ends the search. The index steps back one,
                ' so the scan re-examines the previous clip, which cannot contain SampleN.
                ' Example: SampleN 1000 with clips ending at sample 500 and starting at 2000
                ' leaves PlayBack_SeekI at 0.
                If (SampleN <= CurStartSampleN) And Me.PlayBack_SeekI = -1 Then
                    If N1 <> 0 Then
                        Me.PlayBack_SeekI = N1 - 1
                        Exit Sub
                    Else
                        Me.PlayBack_SeekI = 0
                        Exit Sub
                    End If
                ElseIf (SampleN >= CurStartSampleN) And SampleN < CurStartSampleN + MS_to_Samples(.LengthMS) Then
                    With Get_EventObj(.ID)
                        .FileInputOBJ.Seek(SampleN + .SubSampleN)
                    End With
                    If Me.PlayBack_SeekI = -1 Then
                        Me.PlayBack_SeekI = N1
                        Exit Sub
                    End If
                End If
            End With
        Next
        ' Reached only when no clip contains or follows SampleN.
        For Each EventO In Me.EventObjs
            EventO.Remove = False
            EventO.JustAdded = False
        Next
        ' After a completed For loop N1 equals Count, so the scan in RequestData_Internal finds no
        ' clips.
        Me.PlayBack_SeekI = N1
    End Sub
    Private Function MS_to_Samples(ByVal ms As Integer) As Long
        ' The division yields a Double, so fractional rates survive: 10 ms at 44100 Hz gives 441
        ' samples.
        Return ms * (Me.SampleRate / 1000)
    End Function
    ''' <summary>
    ''' Removes at most one object per pass and restarts the search, so indices never shift under
    ''' the loop; the connector is freed before removal.
    ''' </summary>
    Private Sub FreeUnusedEventsObjs()
        Dim RemoveI As Integer = 0
        While RemoveI <> -1
            RemoveI = -1
            For N1 As Integer = 0 To EventObjs.Count - 1
                Dim ExistInPlayBackList As Boolean = False
                For Each N2 In Me.PlaybackEventList
                    If N2.ID = EventObjs(N1).EventID Then
                        ExistInPlayBackList = True
                    End If
                Next
                If ExistInPlayBackList = False Then
                    RemoveI = N1
                    Exit For
                End If
            Next
            If RemoveI <> -1 Then
                EventObjs(RemoveI).ConnectorOBJ.Free(False)
                Me.EventObjs.RemoveAt(RemoveI)
            End If
        End While
    End Sub
    Protected Overrides Function RequestData_Internal(ByVal CurSampleN As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        If Bypass = True Then Return RequestDataResult.ChannelDisabled
        ' A repeated request keeps the previous block in Buffer instead of reading the files
        ' again.
        If CurSampleN = Me.LastRequestedSample Then Return RequestDataResult.Valid
        ' Only backward jumps reseek; forward requests continue from the saved scan index.
        If CurSampleN < Me.LastRequestedSample Then
            Me.Seek(CurSampleN)
        End If
        Me.LastRequestedSample = CurSampleN

        Dim N2 As Integer
        For N2 = Me.PlayBack_SeekI To Me.PlaybackEventList.Count - 1 'Find events to play until EndOfNeededData
            With Me.PlaybackEventList(N2)
                Dim EventObj As ActiveEventClass = Get_EventObj(.ID)
                Dim StartSampleN As Long = MidiClock.GetSample_From_BeatN(.BeatPos)
                ' Timeline end is the timeline start plus the clip's file span from
                ' WaveStartSample to EndSampleN.
                Dim EndSampleN As Long = StartSampleN + EventObj.EndSampleN - EventObj.WaveStartSample

                If ((StartSampleN <= CurSampleN) And (EndSampleN > CurSampleN)) Then 'Event started and it has not finished
                    Me.ActiveEvents.Add(EventObj)
                    EventObj.JustAdded = False
                    EventObj.EventSamplePos = StartSampleN
                    ' Moving past the clip stops the next block's scan from adding it twice.
                    Me.PlayBack_SeekI = N2 + 1
                    Continue For
                ElseIf StartSampleN >= CurSampleN Then
                    If StartSampleN >= CurSampleN + RequestedSamples Then Exit For 'IMPORTANT: THIS ASSUMES THAT THE EVENTLIST IS SORTED BY TIME

                    ' The clip starts inside this block; JustAdded and EventSamplePos let the
                    ' mixer place its samples at the right offset.
                    Me.ActiveEvents.Add(EventObj)
                    EventObj.JustAdded = True
                    EventObj.EventSamplePos = StartSampleN
                    Me.PlayBack_SeekI = N2 + 1
                End If
            End With
        Next
        'Read the audio of the events to play And check For events that ended (Index>EndSampleN)
        Dim RemoveEventsMarked As Boolean = False
        ' DataAdded turns true after the first clip writes into Buffer, so that clip overwrites stale
        ' data and every later clip is mixed on top of it.
        Dim DataAdded As Boolean = False
        For Each EvObj As ActiveEventClass In Me.ActiveEvents
            With EvObj
                ' File sample just past this block for the clip.
                Dim IndexEndSampleN As Long = CurSampleN + .SubSampleN + RequestedSamples
                If IndexEndSampleN > .EndSampleN Then 'Event ended
                    ' Example: a 512-sample block at file position 10000 with EndSampleN 10200
                    ' gives IndexEndSampleN 10512 and overshoot 312, so 200 samples are read. An
                    ' overshoot of 512 or more means the clip ended earlier and nothing is read.
                    If IndexEndSampleN - .EndSampleN < RequestedSamples Then 'Check if event already added any audio
                        Dim ReadToEndLenght As Integer = RequestedSamples - (IndexEndSampleN - .EndSampleN) 'ReadToEndLenght + CurBufferStartSample = RequestedSamples
                        If .ConnectorOBJ.RequestData(CurSampleN + .SubSampleN, ReadToEndLenght) = RequestDataResult.Valid Then
                            Dim CurIndex As Long = CurSampleN + .SubSampleN
                            If CurIndex >= .FadeOutStartSample Then 'Does (CurSampleN + EvObj.IndexEndSampleN) belong to a FadeOut time interval?
                                'YES
                                DoFadeOut(.ConnectorOBJ.Buffer, ReadToEndLenght, 1 - (CurIndex - .FadeOutStartSample) * .FadeOutAddFactor, .FadeOutAddFactor)
                            End If
                            ' Ending clips are written at block offset 0.
                            AddAudioDataToBuffer(.ConnectorOBJ.Buffer, ReadToEndLenght, Not DataAdded, 0, .GainFactor)
                            DataAdded = True
                        End If
                    End If
                    ' The clip is marked rather than removed because ActiveEvents is being
                    ' enumerated.
                    .Remove = True
                    RemoveEventsMarked = True
                Else
                    Dim CurStart1 As Integer = 0
                    Dim FixFadeIn As Integer = 0
                    If .JustAdded Then
                        ' Offset of the clip's first sample in the block. Reading starts at CurPos
                        ' + CurStart1, the clip's file start, and fills RequestedSamples -
                        ' CurStart1 samples.
                        CurStart1 = .EventSamplePos - CurSampleN
                        FixFadeIn = CurStart1
                        .JustAdded = False
                    End If
                    Dim CurPos As Long = CurSampleN + .SubSampleN
                    Dim RequestedSamples2 As Integer = RequestedSamples - CurStart1
                    ' A connector without valid data leaves the clip out of this block but keeps
                    ' it active.
                    If .ConnectorOBJ.RequestData(CurPos + CurStart1, RequestedSamples2) <> RequestDataResult.Valid Then GoTo NextEvent
                    If .FadeInEndSample > 0 Then
                        ' The test uses the block start, so the whole block is faded whenever it
                        ' begins before FadeInEndSample; DoFadeIn caps the factor at 1.
                        If .FadeInEndSample > CurPos Then
                            ' Start factor is distance from the file start times the step.
                            ' Example: WaveStartSample 24000, CurPos 24500 and a 1000-sample fade
                            ' give 0.5. FixFadeIn makes a just-started clip begin at factor 0.
                            DoFadeIn(.ConnectorOBJ.Buffer, RequestedSamples2, (CurPos + FixFadeIn - .WaveStartSample) * .FadeInAddFactor, .FadeInAddFactor)
                        End If
                    End If
                    If CurPos >= .FadeOutStartSample Then
                        DoFadeOut(.ConnectorOBJ.Buffer, RequestedSamples2, 1 - (CurPos + FixFadeIn - .FadeOutStartSample) * .FadeOutAddFactor, .FadeOutAddFactor)
                    End If
                    AddAudioDataToBuffer(.ConnectorOBJ.Buffer, RequestedSamples2, Not DataAdded, CurStart1, .GainFactor)
                    DataAdded = True
                End If
            End With
NextEvent:
        Next
        ' Removes marked clips one per pass, restarting the search each time; their Remove flags
        ' stay set until Init_EventObj or Seek resets them.
        While RemoveEventsMarked
            Dim RemoveI As Integer = -1
            For N = 0 To ActiveEvents.Count - 1
                If ActiveEvents(N).Remove Then RemoveI = N : Exit For
            Next
            If RemoveI <> -1 Then
                Me.ActiveEvents.RemoveAt(RemoveI)
            Else
                RemoveEventsMarked = False
            End If
        End While
        If DataAdded Then
            Me.BufferEmpty = False
            Return RequestDataResult.Valid
        Else
            ' No clip produced audio. Past the last listed clip this means the end; otherwise it
            ' is a gap, and Buffer is zeroed once so the gap plays as silence.
            If Me.PlayBack_SeekI >= Me.EventsList.Count Then 'End Reached
                Return RequestDataResult.EndReached
            Else
                If Me.BufferEmpty = False Then
                    Array.Clear(Me.Buffer, 0, Me.Buffer.Count)
                    Me.BufferEmpty = True
                End If
                Return RequestDataResult.DataNotAvailable
            End If
        End If
    End Function
    ''' <summary>
    ''' Scales both channels of each frame by one factor, raising it by AddFactor per frame. The
    ''' source holds channel 0 in its first RequestedSamples slots and channel 1 in the next.
    ''' </summary>
    Sub DoFadeIn(ByRef wBuffer() As Single, ByVal RequestedSamples As Integer, ByVal CurFactor As Double, ByVal AddFactor As Double)
        For N = 0 To RequestedSamples - 1
            wBuffer(N) *= CurFactor
            wBuffer(N + RequestedSamples) *= CurFactor
            ' The fade may end inside the block; the rest plays at full level.
            CurFactor = Math.Min(CurFactor + AddFactor, 1)
        Next
    End Sub
    ''' <summary>
    ''' Lowers the factor by AddFactor per frame; starting at 0.5 with step 0.001, the 256th frame
    ''' is scaled by 0.245.
    ''' </summary>
    Sub DoFadeOut(ByRef wBuffer() As Single, ByVal RequestedSamples As Integer, ByVal CurFactor As Double, ByVal AddFactor As Double)
        For N = 0 To RequestedSamples - 1
            wBuffer(N) *= CurFactor
            wBuffer(N + RequestedSamples) *= CurFactor
            CurFactor -= AddFactor
        Next
    End Sub
    ''' <summary>
    ''' Writes both channels at ShiftSamples, channel 1 offset by wBufferSize, scaled by GainFactor;
    ''' the block's first clip overwrites and later clips are summed.
    ''' </summary>
    Private Sub AddAudioDataToBuffer(ByRef wBuffer() As Single, ByVal RequestedSamples As Integer, ByVal FirstCopy As Boolean, ByVal ShiftSamples As Integer, ByVal GainFactor As Double)
        If Me.TotalChannels <> 2 Then Throw New Exception("AudioEventsData::AddAudioDataToBuffer - Invalid channel number")
        If FirstCopy Then
            ' A full-length first copy overwrites every slot itself, so only shorter copies need
            ' the clear, which is skipped when Buffer is already zero.
            If RequestedSamples < Me.wBufferSize And Me.BufferEmpty = False Then 'if it is FirstCopy then all the buffer must be 'cleaned first' therefore all unused data must be cleaned
                Array.Clear(Me.Buffer, 0, Me.Buffer.Count)
            End If
            For N = 0 To RequestedSamples - 1
                Me.Buffer(N + ShiftSamples) = wBuffer(N) * GainFactor
                Me.Buffer(N + Me.wBufferSize + ShiftSamples) = wBuffer(N + RequestedSamples) * GainFactor
            Next
        Else
            For N = 0 To RequestedSamples - 1
                Me.Buffer(N + ShiftSamples) += wBuffer(N) * GainFactor
                Me.Buffer(N + Me.wBufferSize + ShiftSamples) += wBuffer(N + RequestedSamples) * GainFactor
            Next
        End If
    End Sub
    ''' <summary>
    ''' Declares 32-bit float output with separately stored channels at the given rate; the two
    ''' channels set here are required by AddAudioDataToBuffer.
    ''' </summary>
    Public Sub New(ByVal SampleRate As Integer, ByVal wMidiClock As MidiClock)
        MyBase.New()
        Me.DataInfo.BitsPerSamples = 32
        Me.DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        Me.DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        Me.DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        Me.DataInfo.SampleRate = SampleRate
        Me.MidiClock = wMidiClock
        Me.TotalChannels = 2
        Me.ObjectID = AE.IDCounter
    End Sub
    ''' <summary>
    ''' Returns the first clip with the ID, or Nothing.
    ''' </summary>
    Public Function GetEvent(ByVal ID As Long) As Object Implements iEventsCommonFunctions.GetEvent
        For Each N In Me.EventsList
            If N.ID = ID Then Return N
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' wChannelLength is the beat where the latest clip ends. EventEndMS holds milliseconds
    ''' (start in ms plus LengthMS) until it is converted to samples and then beats.
    ''' wMaxEventLengthID records the longest clip's ID.
    ''' </summary>
    Private Sub CalculateMaxEventLength()
        Dim EventLength As Long = 0
        Dim EventEndMS As Long = 0
        Dim TempoMapI As Integer
        For Each E In EventsList
            ' The strict comparison keeps the first of equally long clips.
            If E.LengthMS > EventLength Then
                EventLength = E.LengthMS
                wMaxEventLengthID = E.ID
            End If
            ' The start is converted to milliseconds so it can be added to LengthMS.
            Dim EventStartSampleMS As Double = Me.MidiClock.GetSample_From_BeatN(E.BeatPos, TempoMapI) / AE.SampleRate * 1000
            If (E.LengthMS + EventStartSampleMS) > EventEndMS Then
                EventEndMS = (E.LengthMS + EventStartSampleMS)
            End If
        Next
        wChannelLength = Me.MidiClock.GetBeatN_From_Sample(EventEndMS * AE.SampleRate / 1000)
    End Sub
    Public ReadOnly Property MaxEventLength() As Double Implements iEventsCommonFunctions.MaxEventLength
        Get
            Throw New Exception("AudioEventsData::MaxEventLength - Function not ready")
        End Get
    End Property
    Public ReadOnly Property ChannelLength() As Double Implements iEventsCommonFunctions.ChannelLength
        Get
            Return wChannelLength
        End Get
    End Property
    ''' <summary>
    ''' Accepted only while locked; the clip reaches playback when UnLockEventList sorts and copies
    ''' the list.
    ''' </summary>
    Public Sub AddEvent(ByVal wEvent As WaveEventClass)
        If Me.EventListLocked = False Then Throw New Exception("AudioEventsData::AddAudioEvent - List not locked")
        EventsList.Add(wEvent)
    End Sub
    Public Sub RemoveEvent(ByVal EventID As Long)
        If Me.EventListLocked = False Then Throw New Exception("AudioEventsData::RemoveAudioEvent - List not locked")
        ' Removes only the first clip with the ID, and exits at once so the shifted indices are
        ' never read; an unknown ID changes nothing.
        For N = 0 To EventsList.Count - 1
            With EventsList(N)
                If .ID = EventID Then
                    EventsList.RemoveAt(N)
                    Exit For
                End If
            End With
        Next
    End Sub
    Public Sub ClearSelection() Implements iEventsCommonFunctions.ClearSelection
        For Each N In EventsList
            N.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Per-clip playback state. EventSamplePos is a timeline sample, and the other positions are
    ''' file samples of the clip's audio.
    ''' </summary>
    Private Class ActiveEventClass
        Public EventID As Long
        Public ConnectorOBJ As GeneralConnector
        Public FileInputOBJ As FileInput
        Public GainFactor As Double
        ''' <summary>
        ''' Added to a timeline sample to get the file sample.
        ''' </summary>
        Public SubSampleN As Long
        Public EndSampleN As Long
        Public Remove As Boolean
        ''' <summary>
        ''' Set for a clip starting inside the current block; its samples are shifted by the start
        ''' offset once, then it is cleared.
        ''' </summary>
        Public JustAdded As Boolean
        Public EventSamplePos As Integer
        Public FadeInEndSample As Long
        Public FadeOutStartSample As Long
        Public WaveStartSample As Long
        Public FadeInAddFactor As Double
        Public FadeOutAddFactor As Double
        Public Selected As Boolean
    End Class
End Class
