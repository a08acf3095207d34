' Edits events on a project's channels: it adds audio and MIDI events, selects, moves, copies,
' resizes, splits and removes them, sets fades and gain, and crossfades overlapping selected audio
' events. Methods find a channel by ID through Project, or an event through
' Project.Util.FindEvent, and change it in place. Timeline positions are beats, while an audio
' event's StartSampleMS/EndSampleMS window into its source is in ms; the two are converted through
' sample numbers from Project.AudioEngine.MidiClock. The brush methods are built from SplitEvent,
' RemoveEvent, ResizeEventLeft/Right and SetEventGain. Option Compare Text makes this file's
' string comparisons (the audio-folder check, the gain brush's tags) case-insensitive.
Option Compare Text

Public Class EditEventsClass
    Inherits EditParentClass

    ''' <summary>
    ''' Channel shared by MoveEvent, MoveEventCopy, ResizeEventRight and ResizeEventLeft: a call
    ''' that passes ChannelID -1 reuses the channel from the last call that passed one. It starts at
    ''' 0.
    ''' </summary>
    Dim MoveEvent_PrevChannelID As Long = 0

    ''' <summary>
    ''' Stores the project in the inherited Project member; every method here reads channels, the
    ''' clock and IDs through it.
    ''' </summary>
    Public Sub New(ByVal wProject As ProjectClass)
        Project = wProject
    End Sub

#Region "Adding"

    ''' <summary>
    ''' Registers a ready-made audio event. It replaces the event's ID with the value of
    ''' Project.IDCounter and fills in beat fade lengths from ms fade lengths before handing the
    ''' event to the channel.
    ''' </summary>
    Public Sub AddAudioEvent(ByVal ChannelID As Long, ByVal wEvent As AudioEngine.WaveEventClass)
        Dim cnl As AudioChannel = Project.AudioChannel(ChannelID)

        wEvent.ID = Project.IDCounter

        ' A beat length is filled in only when it is 0 and a ms length is given. A beat length
        ' that is already set is kept. The ms length is counted in samples from the clip's start,
        ' or back from its end, and turned into beats there.
        With Project.AudioEngine.MidiClock
            Dim StartSampleN As Long = .GetSample_From_BeatN(wEvent.BeatPos)
            ' End of the clip in samples. For example, LengthMS 2000 at a 48000 Hz sample rate
            ' puts EndSampleN 96000 samples after StartSampleN.
            Dim EndSampleN As Long = StartSampleN + CLng(wEvent.LengthMS * .SampleRate / 1000)
            If wEvent.FadeIN_LengthMS > 0 And wEvent.FadeIN_LengthBeats = 0 Then wEvent.FadeIN_LengthBeats = .GetBeatN_From_Sample(StartSampleN + CLng(wEvent.FadeIN_LengthMS * .SampleRate / 1000)) - wEvent.BeatPos
            ' The fade-out is measured back from the clip end, so its beat length reflects the
            ' tempo at the end of the clip rather than at the start.
            If wEvent.FadeOUT_LengthMS > 0 And wEvent.FadeOUT_LengthBeats = 0 Then wEvent.FadeOUT_LengthBeats = .GetBeatN_From_Sample(EndSampleN) - .GetBeatN_From_Sample(EndSampleN - CLng(wEvent.FadeOUT_LengthMS * .SampleRate / 1000))
        End With

        cnl.AudioEngineEvents.AddEvent(wEvent)
    End Sub


    ''' <summary>
    ''' Only audio channels are handled; for MIDI channels this does nothing. An event counts as in
    ''' range only when it lies wholly inside StartTime..EndTime (in beats), so with a range of 4..8
    ''' an event spanning 3..5 is treated as out of scope. Out-of-scope events are deselected only
    ''' when ClearOutOfScopeEvents is True; otherwise their selection is left as it was.
    ''' </summary>
    Public Sub SelectEvents(ByVal ChannelID As Long, ByVal StartTime As Double, ByVal EndTime As Double, ByVal ClearOutOfScopeEvents As Boolean)
        Dim chn As Object = Project.Channel(ChannelID)

        If TypeOf chn Is AudioChannel = True Then
            Dim cnl As AudioChannel = chn
            Dim ev As AudioEngine.WaveEventClass

            For Each ev In cnl.AudioEngineEvents.EventsList
                If (ev.BeatPos >= StartTime AndAlso ev.GetEndBeatN(Project.AudioEngine.MidiClock) <= EndTime) Then
                    ev.Selected = True

                ElseIf ClearOutOfScopeEvents Then
                    'clear outofscope selected events
                    ev.Selected = False
                End If
            Next
        End If
    End Sub


#Region "file->audio channel"
    ''' <summary>
    ''' Creates an event that plays a whole audio file from BeatPos and returns it, or returns
    ''' Nothing when FileInfo is not valid. With CopyToAudioPath set, a file outside the project's
    ''' audio folder is copied there first under a name from GetValidFileName. If the copy fails, a
    ''' message is shown and the event still gets added, pointing at the original file.
    ''' </summary>
    Public Function AddAudioEvent(ByVal ChannelID As Long, ByVal BeatPos As Double, ByVal FileInfo As AudioEngine.AudioFileInfo, ByVal CopyToAudioPath As Boolean) As AudioEngine.WaveEventClass
        If FileInfo.Valid = False Then Return Nothing

        Dim wEvent As New AudioEngine.WaveEventClass

        Dim title As String = System.IO.Path.GetFileNameWithoutExtension(FileInfo.FilePath)
        Dim wavePath As String = FileInfo.FilePath

        If CopyToAudioPath Then
            ' The folders are compared as plain strings, case-insensitively, so the same folder
            ' written in another form counts as different and triggers a copy.
            If System.IO.Path.GetDirectoryName(wavePath) <> Project.Paths.AudioPath Then
                'copy
                Dim newWavefileName As String = GetValidFileName(wavePath)
                newWavefileName = Project.Paths.AudioPath & "\" & newWavefileName

                'actually copy the file
                Try
                    System.IO.File.Copy(FileInfo.FilePath, newWavefileName)
                    wavePath = newWavefileName
                Catch ex As Exception
                    MsgBox("Error copying the file to the Audio Folder.", MsgBoxStyle.Exclamation, "Easy audio mixer")
                End Try
            End If
        End If

        wEvent.BeatPos = BeatPos
        wEvent.StartSampleMS = 0
        ' The event spans the whole file, so for example a 3.5 s file gives EndSampleMS 3500.
        wEvent.EndSampleMS = FileInfo.FileLengthSecs * 1000
        wEvent.Title = title
        wEvent.ID = Project.IDCounter
        wEvent.FilePath = wavePath

        Dim cnl As AudioChannel = Project.AudioChannel(ChannelID)
        cnl.AudioEngineEvents.AddEvent(wEvent)

        Return wEvent
    End Function

    ''' <summary>
    ''' Returns only a file name, with no folder, that is not yet used in the audio folder. A free
    ''' name is returned unchanged. Otherwise a " - " plus date/time stamp is appended, and " (1)",
    ''' " (2)" and so on are added until a name is free.
    ''' </summary>
    Public Function GetValidFileName(ByVal OriginalFileName As String) As String
        'check if file already exists
        OriginalFileName = System.IO.Path.GetFileName(OriginalFileName)

        If System.IO.File.Exists(Project.Paths.AudioPath & "\" & OriginalFileName) Then
            'file exists, choose a new filename
            Dim NowStr As String
            With System.DateTime.Now
                ' Year, month and day are not zero-padded, while hour and minute are padded to two
                ' digits, so the stamp looks like "Y-M-D HHMM".
                NowStr = .Year & "-" & .Month & "-" & .Day
                NowStr = NowStr & " " & Format(.Hour, "00") & Format(.Minute, "00")
            End With

            Dim FileName As String = System.IO.Path.GetFileNameWithoutExtension(OriginalFileName) & " - " & NowStr
            Dim FileExtension As String = System.IO.Path.GetExtension(OriginalFileName)

            Dim i_str As String = ""
            ' The first pass tries the stamped name with no counter, and each failed pass sets the
            ' counter for the next one. The last name tried therefore ends in " (999)".
            For index As Integer = 1 To 1000
                Dim newFileName As String = FileName & i_str & FileExtension

                If Not System.IO.File.Exists(Project.Paths.AudioPath & "\" & newFileName) Then
                    'found free name
                    Return newFileName
                End If

                i_str = " (" & index & ")"
            Next
        Else
            Return OriginalFileName
        End If
    End Function
#End Region

    ''' <summary>
    ''' Unlike AddAudioEvent, this keeps the event's existing ID and fade lengths and converts
    ''' nothing.
    ''' </summary>
    Public Sub AddAudioEvent_Direct(ByVal ChannelID As Long, ByVal wEvent As AudioEngine.WaveEventClass)
        Dim cnl As AudioChannel = Project.AudioChannel(ChannelID)

        cnl.AudioEngineEvents.AddEvent(wEvent)
    End Sub

#End Region

#Region "changing"

    ''' <summary>
    ''' Sets the fade-in length in beats. When the fade-in and fade-out together exceed the event
    ''' length, the fade-out gives way, but never below 0, and then the fade-in is clamped to
    ''' 0..length. For example, with length 4 and fade-out 3, setting fade-in 2 leaves fade-out 2.
    ''' Setting fade-in 6 gives fade-out 0 and fade-in 4.
    ''' </summary>
    Public Sub SetFadeIn(ByVal EventID As Long, ByVal FadeLength As Double, Optional ByVal ChannelID As Long = 0)
        Dim ev As AudioEngine.WaveEventClass = Project.Util.FindEvent(EventID, ChannelID)

        If ev Is Nothing Then Exit Sub
        Dim totalLength As Double = ev.GetEndBeatN(Project.AudioEngine.MidiClock) - ev.BeatPos

        ev.FadeIN_LengthBeats = FadeLength

        If ev.FadeOUT_LengthBeats + ev.FadeIN_LengthBeats > totalLength Then
            ev.FadeOUT_LengthBeats = totalLength - ev.FadeIN_LengthBeats
            If ev.FadeOUT_LengthBeats < 0 Then ev.FadeOUT_LengthBeats = 0
        End If

        ev.FadeIN_LengthBeats = Util.FixBound(ev.FadeIN_LengthBeats, 0, totalLength)
    End Sub

    ''' <summary>
    ''' The gain is clamped into -16..6; for example, 9 is stored as 6.
    ''' </summary>
    Public Sub SetEventGain(ByVal EventID As Long, ByVal Gain As Double, Optional ByVal ChannelID As Long = 0)
        Dim ev As AudioEngine.WaveEventClass = Project.Util.FindEvent(EventID, ChannelID)

        If ev Is Nothing Then Exit Sub

        ev.Gain = Util.FixBound(Gain, -16.0, 6.0)
    End Sub

    ''' <summary>
    ''' The cursor must lie within the event, edges included, or nothing changes and False is
    ''' returned. The fade-in ends at the cursor: for an event at beat 8 with length 4 and cursor
    ''' 9.5, the fade-in becomes 1.5.
    ''' </summary>
    Public Function SetFadeIn_ByCursorPos(ByVal EventID As Long, ByVal CursorPos As Double, Optional ByVal ChannelID As Long = 0) As Boolean
        Dim ev As AudioEngine.WaveEventClass = Project.Util.FindEvent(EventID, ChannelID)

        If ev Is Nothing Then Return False
        Dim totalLength As Double = ev.GetEndBeatN(Project.AudioEngine.MidiClock) - ev.BeatPos

        'valid cursorpos?
        If CursorPos >= ev.BeatPos And CursorPos <= (ev.BeatPos + totalLength) Then
            SetFadeIn(EventID, CursorPos - ev.BeatPos, ChannelID)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' The fade-out runs from the cursor to the event end. For an event at beat 8 with length 4 and
    ''' cursor 9.5, it becomes 4 - 1.5 = 2.5.
    ''' </summary>
    Public Function SetFadeOut_ByCursorPos(ByVal EventID As Long, ByVal CursorPos As Double, Optional ByVal ChannelID As Long = 0) As Boolean
        Dim ev As AudioEngine.WaveEventClass = Project.Util.FindEvent(EventID, ChannelID)

        If ev Is Nothing Then Return False
        Dim totalLength As Double = ev.GetEndBeatN(Project.AudioEngine.MidiClock) - ev.BeatPos

        'valid cursorpos?
        If CursorPos >= ev.BeatPos And CursorPos <= (ev.BeatPos + totalLength) Then
            SetFadeOut(EventID, totalLength - (CursorPos - ev.BeatPos), ChannelID)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Mirror of SetFadeIn: here the fade-in gives way when both fades together exceed the length,
    ''' and then the fade-out is clamped to 0..length.
    ''' </summary>
    Public Sub SetFadeOut(ByVal EventID As Long, ByVal FadeLength As Double, Optional ByVal ChannelID As Long = 0)
        Dim ev As AudioEngine.WaveEventClass = Project.Util.FindEvent(EventID, ChannelID)

        If ev Is Nothing Then Exit Sub
        Dim totalLength As Double = ev.GetEndBeatN(Project.AudioEngine.MidiClock) - ev.BeatPos

        ev.FadeOUT_LengthBeats = FadeLength

        If ev.FadeOUT_LengthBeats + ev.FadeIN_LengthBeats > totalLength Then
            ev.FadeIN_LengthBeats = totalLength - ev.FadeOUT_LengthBeats
            If ev.FadeIN_LengthBeats < 0 Then ev.FadeIN_LengthBeats = 0
        End If

        ev.FadeOUT_LengthBeats = Util.FixBound(ev.FadeOUT_LengthBeats, 0, totalLength)
    End Sub
#End Region

#Region "for midi events"
    ''' <summary>
    ''' The event gets its ID from Project.IDCounter and is appended straight to the channel's MIDI
    ''' list, with no lock and no beat conversion.
    ''' </summary>
    Public Sub AddMidiEvent(ByVal ChannelID As Long, ByVal wEvent As AudioEngine.MidiEvent)
        Dim Cnl As MidiChannel = Project.MidiChannel(ChannelID)

        wEvent.ID = Project.IDCounter
        Cnl.AudioEngineEvents.MidiEvents.Add(wEvent)
    End Sub
#End Region

#Region "Brush"

    ''' <summary>
    ''' Clears the beat range on one channel. Events wholly inside are removed, an event covering
    ''' both edges is split at the start edge, and events crossing one edge are trimmed back to that
    ''' edge. For example, with range 4..6, an event spanning 0..10 is split into 0..4 and 4..10.
    ''' The second part then crosses the end edge and is trimmed to 6..10. Returns True if anything
    ''' changed.
    ''' </summary>
    Public Function Brush_RemoveEvents(ByVal ChannelID As Long, ByVal StartBeatN As Double, ByVal EndBeatN As Double) As Boolean
        ' The range may be given in either order, for example when the brush was dragged
        ' leftwards.
        If StartBeatN > EndBeatN Then Util.Swap(StartBeatN, EndBeatN)

        Dim chn As Object = Project.Channel(ChannelID)
        Dim EventsRemoved As Boolean = False

        If TypeOf chn Is AudioChannel = True Then
            Dim cnl As AudioChannel = chn

            'collect
            Dim wAudioEvent As AudioEngine.WaveEventClass 'current for loop
            Dim IDList As New List(Of Long)

' Every change alters the event list, so the scan restarts from the first event after each one.
' IDList keeps events that are already finished from being handled again.
again:
            For Each wAudioEvent In cnl.AudioEngineEvents.EventsList
                If Not IDList.Contains(wAudioEvent.ID) Then
                    Dim BeatStart As Double = wAudioEvent.BeatPos
                    Dim BeatEnd As Double = wAudioEvent.GetEndBeatN(Project.AudioEngine.MidiClock)

                    'full in range
                    If BeatStart >= StartBeatN And BeatEnd <= EndBeatN Then
                        RemoveEvent(wAudioEvent.ID, cnl.ID)
                        IDList.Add(wAudioEvent.ID)
                        EventsRemoved = True
                        GoTo again
                    End If

                    'start & end is in range
                    If BeatStart < StartBeatN And BeatEnd > EndBeatN Then
                        ' The event is not added to IDList here, because after the split it and
                        ' the new right-hand part are rescanned: the left part ends at StartBeatN
                        ' and matches nothing, and the right part is trimmed by the start-in-range
                        ' case.
                        SplitEvent(wAudioEvent.ID, StartBeatN, cnl.ID)
                        EventsRemoved = True
                        GoTo again
                    End If

                    'end of event in range
                    If BeatStart < StartBeatN And BeatEnd > StartBeatN Then
                        ' StartBeatN - BeatEnd is negative, which pulls the end back to the range
                        ' start; for example, an event spanning 2..6 with range 4..8 gets -2. The
                        ' fade-out is cleared because the cut edge is now the end.
                        ResizeEventRight(wAudioEvent.ID, StartBeatN - BeatEnd, cnl.ID)
                        wAudioEvent.FadeOUT_LengthBeats = 0
                        wAudioEvent.FadeOUT_LengthMS = 0
                        IDList.Add(wAudioEvent.ID)
                        EventsRemoved = True
                        GoTo again
                    End If

                    'start of event in range
                    If BeatStart < EndBeatN And BeatEnd > EndBeatN Then
                        ' EndBeatN - BeatStart is positive, which moves the start forward to the
                        ' range end; for example, an event spanning 6..12 with range 4..8 gets +2.
                        ' The fade-in is cleared because the cut edge is now the start.
                        ResizeEventLeft(wAudioEvent.ID, EndBeatN - BeatStart, cnl.ID)
                        wAudioEvent.FadeIN_LengthBeats = 0
                        wAudioEvent.FadeIN_LengthMS = 0
                        IDList.Add(wAudioEvent.ID)
                        EventsRemoved = True
                        GoTo again
                    End If
                End If
            Next

        ElseIf TypeOf chn Is MidiChannel = True Then
            'remove midi events
            Dim cnl As MidiChannel = chn

            'collect
            Dim wEvent As AudioEngine.MidiEvent
            Dim IDList As New List(Of Long)

again_Midi:
            For Each wEvent In cnl.AudioEngineEvents.MidiEvents
                If Not IDList.Contains(wEvent.ID) Then
                    Dim BeatStart As Double = wEvent.BeatN
                    ' MIDI events store a start and a length, so the end is derived here. The MIDI
                    ' cases below have no fades to clear.
                    Dim BeatEnd As Double = wEvent.Length + BeatStart

                    'full in range
                    If BeatStart >= StartBeatN And BeatEnd <= EndBeatN Then
                        RemoveEvent(wEvent.ID, cnl.ID)
                        IDList.Add(wEvent.ID)
                        EventsRemoved = True
                        GoTo again_Midi
                    End If

                    'start & end is in range
                    If BeatStart < StartBeatN And BeatEnd > EndBeatN Then
                        SplitEvent(wEvent.ID, StartBeatN, cnl.ID)
                        EventsRemoved = True
                        GoTo again_Midi
                    End If

                    'end of event in range
                    If BeatStart < StartBeatN And BeatEnd > StartBeatN Then
                        ResizeEventRight(wEvent.ID, StartBeatN - BeatEnd, cnl.ID)
                        IDList.Add(wEvent.ID)
                        EventsRemoved = True
                        GoTo again_Midi
                    End If

                    'start of event in range
                    If BeatStart < EndBeatN And BeatEnd > EndBeatN Then
                        ResizeEventLeft(wEvent.ID, EndBeatN - BeatStart, cnl.ID)
                        IDList.Add(wEvent.ID)
                        EventsRemoved = True
                        GoTo again_Midi
                    End If
                End If
            Next
        End If

        Return EventsRemoved
    End Function

    ''' <summary>
    ''' Cuts audio events at the range edges without removing anything, and returns True if any
    ''' split branch ran. Events wholly inside are only marked as done. A split event's new
    ''' right-hand part is not in IDList, so it is rescanned and split again at the other edge when
    ''' needed. For example, with range 4..6, an event spanning 0..10 ends up as 0..4, 4..6 and
    ''' 6..10.
    ''' </summary>
    Public Function Brush_SplitEvents(ByVal ChannelID As Long, ByVal StartBeatN As Double, ByVal EndBeatN As Double) As Boolean
        If StartBeatN > EndBeatN Then Util.Swap(StartBeatN, EndBeatN)

        Dim chn As Object = Project.Channel(ChannelID)
        Dim EventsSplit As Boolean = False

        If TypeOf chn Is AudioChannel = True Then
            Dim cnl As AudioChannel = chn

            'collect
            Dim IDList As New List(Of Long)

again:
            For Each wAudioEvent As AudioEngine.WaveEventClass In cnl.AudioEngineEvents.EventsList
                If Not IDList.Contains(wAudioEvent.ID) Then
                    Dim BeatStart As Double = wAudioEvent.BeatPos
                    Dim BeatEnd As Double = wAudioEvent.GetEndBeatN(Project.AudioEngine.MidiClock)

                    'full in range
                    If BeatStart >= StartBeatN And BeatEnd <= EndBeatN Then
                        IDList.Add(wAudioEvent.ID)

                    ElseIf BeatStart < StartBeatN And BeatEnd > EndBeatN Then
                        'start & end is in range
                        SplitEvent(wAudioEvent.ID, StartBeatN, cnl.ID)
                        IDList.Add(wAudioEvent.ID)
                        EventsSplit = True
                        GoTo again

                    ElseIf BeatStart < StartBeatN And BeatEnd > StartBeatN Then
                        'end of event in range
                        SplitEvent(wAudioEvent.ID, StartBeatN, cnl.ID)
                        IDList.Add(wAudioEvent.ID)
                        EventsSplit = True
                        GoTo again

                    ElseIf BeatStart < EndBeatN And BeatEnd > EndBeatN Then
                        'start of event in range
                        SplitEvent(wAudioEvent.ID, EndBeatN, cnl.ID)
                        IDList.Add(wAudioEvent.ID)
                        EventsSplit = True
                        GoTo again

                    End If
                End If
            Next

        End If

        Return EventsSplit
    End Function

    ''' <summary>
    ''' Applies Gain to the part of each audio event that lies in the range, splitting events so
    ''' that only that part changes. Events are classified in a first pass that leaves the list
    ''' untouched, and are changed in a second pass. ToleranceBeats widens the wholly-inside test
    ''' and narrows the edge tests, so slivers no longer than the tolerance are not split off.
    ''' Returns True if any event was classified.
    ''' </summary>
    Public Function Brush_SetEventsGain(ByVal ChannelID As Long, ByVal StartBeatN As Double, ByVal EndBeatN As Double, ByVal ToleranceBeats As Double, ByVal Gain As Double) As Boolean
        If StartBeatN > EndBeatN Then Util.Swap(StartBeatN, EndBeatN)

        Dim chn As Object = Project.Channel(ChannelID)
        Dim EventsChanged As Boolean = False

        If TypeOf chn Is AudioChannel = True Then
            Dim cnl As AudioChannel = chn

            'Collect events
            Dim eventsFullInRange As New List(Of Long)
            ' Each entry pairs an event ID with a tag: "center", "right" or "left".
            Dim eventsNeedSpecialOperations As New List(Of Util.IDwithTag)

            For Each ev As AudioEngine.WaveEventClass In cnl.AudioEngineEvents.EventsList
                Dim BeatStart As Double = ev.BeatPos
                Dim BeatEnd As Double = ev.GetEndBeatN(Project.AudioEngine.MidiClock)

                ' With range 4..8 and tolerance 0.1, an event spanning 3.95..8.05 counts as wholly
                ' inside, so its whole length gets the gain.
                If BeatStart >= StartBeatN - ToleranceBeats And BeatEnd <= EndBeatN + ToleranceBeats Then
                    'full in range
                    eventsFullInRange.Add(ev.ID)
                    EventsChanged = True

                ElseIf BeatStart < StartBeatN And BeatEnd > EndBeatN Then
                    'start & end is in range, need to be split
                    eventsNeedSpecialOperations.Add(New Util.IDwithTag(ev.ID, "center"))
                    EventsChanged = True

                ElseIf BeatStart < StartBeatN And BeatEnd > StartBeatN + ToleranceBeats Then
                    'end of event in range, needs to be split
                    eventsNeedSpecialOperations.Add(New Util.IDwithTag(ev.ID, "right"))
                    EventsChanged = True

                ElseIf BeatStart < EndBeatN - ToleranceBeats And BeatEnd > EndBeatN Then
                    'start of event in range, needs to be split
                    eventsNeedSpecialOperations.Add(New Util.IDwithTag(ev.ID, "left"))
                    EventsChanged = True
                End If
            Next

            'Apply changes to events

            'Set gain for full in range events
            For Each eventID As Long In eventsFullInRange
                ' SetEventGain clamps the gain into -16..6.
                SetEventGain(eventID, Gain, ChannelID)
            Next
            'Set gain for events needing to be split
            For Each evID As Util.IDwithTag In eventsNeedSpecialOperations
                Select Case evID.Tag
                    Case "center"
                        'division info
                        Dim ev As AudioEngine.WaveEventClass = cnl.AudioEngineEvents.GetEvent(evID.ID)
                        Dim BeatStart As Double = ev.BeatPos
                        Dim BeatEnd As Double = ev.GetEndBeatN(Project.AudioEngine.MidiClock)

                        'start & end is in range, needs to be split
                        Dim newEID As Long, newEID2 As Long

                        ' The start lies within tolerance of StartBeatN, so only the end edge is
                        ' cut. For example, with range 4..8 and tolerance 0.1, an event spanning
                        ' 3.95..12 is split at 8, and its left part 3.95..8 keeps the original ID
                        ' and gets the gain.
                        If BeatStart + ToleranceBeats >= StartBeatN Then
                            'split in begining
                            SplitEvent(evID.ID, EndBeatN, ChannelID)
                            SetEventGain(evID.ID, Gain, ChannelID)

                        ElseIf BeatEnd - ToleranceBeats <= EndBeatN Then
                            'split at the end
                            SplitEvent(evID.ID, StartBeatN, ChannelID, newEID)
                            SetEventGain(newEID, Gain, ChannelID)

                        Else
                            'split in both sides
                            If SplitEvent(evID.ID, StartBeatN, ChannelID, newEID2) = True Then
                                SplitEvent(newEID2, EndBeatN, ChannelID)
                                SetEventGain(newEID2, Gain, ChannelID)
                            End If
                        End If
                    Case "right"
                        'end of event in range, needs to be split
                        Dim newEID As Long

                        ' The new right-hand part, starting at StartBeatN, is the part inside the
                        ' range.
                        If SplitEvent(evID.ID, StartBeatN, ChannelID, newEID) = True Then
                            SetEventGain(newEID, Gain, ChannelID)
                        End If

                    Case "left"
                        'start of event in range, needs to be split
                        If SplitEvent(evID.ID, EndBeatN, ChannelID) = True Then
                            SetEventGain(evID.ID, Gain, ChannelID)
                        End If

                End Select
            Next
        End If

        Return EventsChanged
    End Function

#End Region

#Region "remove and split events"

    ''' <summary>
    ''' The event is looked up only to tell its type. Any event that is not a WaveEventClass is
    ''' removed from the MIDI channel with the same ChannelID.
    ''' </summary>
    Public Sub RemoveEvent(ByVal EventID As Long, Optional ByVal ChannelID As Long = 0)
        Dim ev As Object = Project.Util.FindEvent(EventID, ChannelID)

        If ev Is Nothing Then Exit Sub

        'remove event
        If TypeOf ev Is AudioEngine.WaveEventClass Then
            Project.AudioChannel(ChannelID).AudioEngineEvents.RemoveEvent(EventID)
        Else
            Project.MidiChannel(ChannelID).AudioEngineEvents.RemoveEvent(EventID)
        End If
    End Sub

    ''' <summary>
    ''' Splits ev1 at BeatN: ev1 keeps start..BeatN and a clone, ev2, gets BeatN..end. ev2 is not
    ''' added to any channel; the caller must add it, as SplitEvent does. When either piece would be
    ''' no longer than ToleranceBeats, nothing changes, ev2 is left as passed and False is returned.
    ''' </summary>
    Public Function SplitEventManual(ByVal BeatN As Double, ByVal ev1 As AudioEngine.WaveEventClass, ByRef ev2 As AudioEngine.WaveEventClass, Optional ByVal ToleranceBeats As Double = 0.00000001) As Boolean
        With Project.AudioEngine
            'make sure we dont split too short events
            Dim EndBeatN As Double = ev1.GetEndBeatN(.MidiClock)

            If (BeatN - ev1.BeatPos) > ToleranceBeats AndAlso (EndBeatN - BeatN) > ToleranceBeats Then
                'flatten
                ev2 = ev1.Clone

                ' Saved because ev1's end is overwritten next, and ev2 must keep playing up to the
                ' old end.
                Dim oldEnd As Double = ev1.EndSampleMS

                'set samples
                Dim StartSample As Long = .MidiClock.GetSample_From_BeatN(ev1.BeatPos, 0)
                Dim EndSample As Long = .MidiClock.GetSample_From_BeatN(BeatN, 0)

                ' The source window of ev1 is cut at the audio that plays at BeatN. For example,
                ' if beats ev1.BeatPos..BeatN span 96000 samples at 48000 Hz, EndSampleMS becomes
                ' StartSampleMS + 2000. ev2 then continues reading from that same point, so no
                ' audio is lost or repeated.
                ev1.EndSampleMS = ((EndSample - StartSample) / .MidiClock.SampleRate * 1000) + ev1.StartSampleMS
                ev1.FadeOUT_LengthMS = 0

                ev2.ID = Project.IDCounter
                ev2.BeatPos = BeatN
                ev2.StartSampleMS = ev1.EndSampleMS
                ev2.EndSampleMS = oldEnd
                ev2.FadeIN_LengthMS = 0
                ev2.FadeIN_LengthBeats = 0
                ' ev2 takes over the fade-out, clipped to its own length, before ev1's is cleared
                ' on the next lines; reversing this order would lose the fade. The cut edges
                ' themselves get no fades.
                ev2.FadeOUT_LengthBeats = ev1.FadeOUT_LengthBeats
                If ev2.FadeOUT_LengthBeats > EndBeatN - BeatN Then
                    ev2.FadeOUT_LengthBeats = EndBeatN - BeatN
                End If
                ev1.FadeOUT_LengthBeats = 0
                ' ev1's fade-in is clipped so that it fits the shortened ev1.
                If (BeatN - ev1.BeatPos) < ev1.FadeIN_LengthBeats Then
                    ev1.FadeIN_LengthBeats = (BeatN - ev1.BeatPos)
                End If

                Return True
            End If
        End With

        Return False
    End Function

    ''' <summary>
    ''' Splits an event by ID at BeatN and puts the new right-hand part on the same channel.
    ''' NewEventID is set to the new part's ID. Returns False when the event is not found or the
    ''' split point is not inside it.
    ''' </summary>
    Public Function SplitEvent(ByVal EventID As Long, ByVal BeatN As Double, Optional ByVal ChannelID As Long = 0, Optional ByRef NewEventID As Long = 0) As Boolean
        Dim ev As Object = Project.Util.FindEvent(EventID, ChannelID)

        If ev Is Nothing Then Return False

        If TypeOf ev Is AudioEngine.WaveEventClass Then
            'audio event
            Dim ev2 As AudioEngine.WaveEventClass

            ' Audio events split through SplitEventManual with a tolerance of 1e-8 beats, and the
            ' new part is added only when the split succeeded.
            If SplitEventManual(BeatN, ev, ev2, 0.00000001) = True Then
                NewEventID = ev2.ID
                With Project
                    .AudioChannel(ChannelID).AudioEngineEvents.AddEvent(ev2)
                End With

                Return True
            End If

        Else 'Midi
            Dim ev1 As AudioEngine.MidiEvent = ev

            ' The split point must lie strictly inside the event, so splitting exactly at an edge
            ' returns False.
            If (ev1.BeatN < BeatN And ev1.EndBeatN > BeatN) = False Then Return False

            'flatten
            Dim ev2 As AudioEngine.MidiEvent = ev1.Clone
            Dim oldLength As Double = ev1.Length

            ev1.Length = BeatN - ev1.BeatN

            ev2.ID = Project.IDCounter
            NewEventID = ev2.ID
            ev2.BeatN = BeatN
            ' The new part runs from BeatN to the old end. For example, for an event at 2 with
            ' length 6 split at 5, ev1 keeps length 3 and ev2 starts at 5 with length 3.
            ev2.Length = ev1.BeatN + oldLength - BeatN

            With Project
                .MidiChannel(ChannelID).AudioEngineEvents.MidiEvents.Add(ev2)
            End With

            Return True
        End If

        Return False
    End Function
#End Region

#Region "Move, copy..."
    ''' <summary>
    ''' Copies the selected audio events of each audio channel onto the audio channel DifTrackI
    ''' places away in Project.ChannelsOrder, shifted by DifBeats. Only audio channels are counted,
    ''' and the destination is clamped to the first or last of them, so channels at the edge copy
    ''' into themselves.
    ''' </summary>
    Public Sub DragCopySelectedEvents(ByVal DifBeats As Double, ByVal DifTrackI As Integer)
        Dim AudioChannels As New List(Of AudioChannel)
        Dim MidiChannels As New List(Of MidiChannel)

        'collect channels
        For Each chnID As Long In Project.ChannelsOrder
            Dim chn As Object = Project.Channel(chnID)

            If TypeOf chn Is AudioChannel = True Then
                AudioChannels.Add(chn)

            ElseIf TypeOf chn Is MidiChannel = True Then
                MidiChannels.Add(chn)
            End If

        Next

        Dim maxV As Integer = AudioChannels.Count - 1
        Dim maxM As Integer = MidiChannels.Count - 1

        'Audio
        For i As Integer = 0 To maxV
            ' For a positive DifTrackI the channels are visited from last to first, so each
            ' channel is read as a source before copies from another channel are added to it. For
            ' example, with DifTrackI 1 and four channels, the order is 3→3, 2→3, 1→2 and 0→1.
            Dim V As Integer = If(DifTrackI > 0, maxV - i, i)
            Dim DestV As Integer = Util.FixBound(V + DifTrackI, 0, maxV)
            CopySelectedAudioEvents(AudioChannels(V), AudioChannels(DestV), DifBeats)
        Next

        If maxM >= 0 Then
            Throw New Exception("TODO: DragCopySelectedEvents, implement MIDI")
        End If
    End Sub

    ''' <summary>
    ''' Copies are made first and added afterwards in a single AddRange, so the source list is not
    ''' changed while it is being walked, even when srcChn and destChn are the same channel. The add
    ''' happens between LockEventList and UnLockEventList.
    ''' </summary>
    Private Sub CopySelectedAudioEvents(ByVal srcChn As AudioChannel, ByVal destChn As AudioChannel, ByVal offsetBeatsN As Double)
        Dim newAudioEvents As New List(Of AudioEngine.WaveEventClass)

        'collect the events
        For Each ev As AudioEngine.WaveEventClass In srcChn.AudioEngineEvents.EventsList
            If ev.Selected = True Then
                'clone event
                Dim newEvent As AudioEngine.WaveEventClass = ev.Clone
                newEvent.ID = Project.IDCounter
                ' The copy is shifted and floored at beat 0, and it gets its ID from
                ' Project.IDCounter.
                newEvent.BeatPos += offsetBeatsN
                If newEvent.BeatPos < 0 Then newEvent.BeatPos = 0

                newAudioEvents.Add(newEvent)
            End If
        Next

        'apply the events
        With destChn.AudioEngineEvents
            .LockEventList()

            .EventsList.AddRange(newAudioEvents)

            .UnLockEventList()
        End With
    End Sub

    ''' <summary>
    ''' Shifts an event by DifBeats and floors it at 0. For example, from BeatPos 1 a shift of -3
    ''' lands on 0, not -2, so a later +3 does not restore the old position.
    ''' </summary>
    Public Sub MoveEvent(ByVal EventID As Long, ByVal DifBeats As Double, Optional ByVal ChannelID As Long = -1)
        If ChannelID <> -1 Then MoveEvent_PrevChannelID = ChannelID
        Dim ev As Object = Project.Util.FindEvent(EventID, MoveEvent_PrevChannelID)

        If ev Is Nothing Then Exit Sub

        'move event
        If TypeOf ev Is AudioEngine.WaveEventClass Then
            Dim wAudioEvent As AudioEngine.WaveEventClass = ev

            wAudioEvent.BeatPos += DifBeats
            If wAudioEvent.BeatPos < 0 Then wAudioEvent.BeatPos = 0

        Else
            'midi
            Dim wEvent As AudioEngine.MidiEvent = ev

            wEvent.BeatN += DifBeats
            If wEvent.BeatN < 0 Then wEvent.BeatN = 0

        End If
    End Sub

    ''' <summary>
    ''' Places a shifted clone on the remembered channel. Audio clones go through AddAudioEvent,
    ''' which assigns an ID from Project.IDCounter and derives beat fades from ms fades only where
    ''' the beat fade is 0.
    ''' </summary>
    Public Sub MoveEventCopy(ByVal EventID As Long, ByVal DifBeats As Double, Optional ByVal ChannelID As Long = -1)
        If ChannelID <> -1 Then MoveEvent_PrevChannelID = ChannelID
        Dim ev As Object = Project.Util.FindEvent(EventID, MoveEvent_PrevChannelID)

        If ev Is Nothing Then Exit Sub

        'copy event
        If TypeOf ev Is AudioEngine.WaveEventClass Then
            'audio event
            Dim wEvent As AudioEngine.WaveEventClass = ev.Clone

            wEvent.BeatPos += DifBeats
            If wEvent.BeatPos < 0 Then wEvent.BeatPos = 0

            AddAudioEvent(MoveEvent_PrevChannelID, wEvent)
        Else
            'midi
            Dim wEvent As AudioEngine.MidiEvent = ev.Clone
            wEvent.BeatN += DifBeats
            If wEvent.BeatN < 0 Then
                wEvent.BeatN = 0
                Throw New Exception("MoveEventCopy: Midi not supported")
            End If
            AddMidiEvent(MoveEvent_PrevChannelID, wEvent)
        End If
    End Sub

    ''' <summary>
    ''' Moves the event end by DifBeats while the start stays put. The length never drops below
    ''' ConstantsAndTypes.MinEventSizeBEATS. For audio events the fades are trimmed to fit and
    ''' EndSampleMS is recomputed, so the source window matches the new beat length.
    ''' </summary>
    Public Sub ResizeEventRight(ByVal EventID As Long, ByVal DifBeats As Double, Optional ByVal ChannelID As Long = -1)
        If ChannelID <> -1 Then MoveEvent_PrevChannelID = ChannelID
        Dim ev As Object = Project.Util.FindEvent(EventID, MoveEvent_PrevChannelID)

        If ev Is Nothing Then Exit Sub

        'resize event right
        If TypeOf ev Is AudioEngine.WaveEventClass Then
            'audio event
            Dim wAudioEvent As AudioEngine.WaveEventClass = ev
            Dim EndB As Double = wAudioEvent.GetEndBeatN(Project.AudioEngine.MidiClock)
            Dim newLengthB As Double = EndB - wAudioEvent.BeatPos + DifBeats

            '`~Limit length
            If newLengthB < ConstantsAndTypes.MinEventSizeBEATS Then newLengthB = ConstantsAndTypes.MinEventSizeBEATS
            EndB = wAudioEvent.BeatPos + newLengthB

            ' The fade-out gives way first, and then the fade-in is capped at the length. For
            ' example, with new length 1, fade-in 0.5 and fade-out 2, the fade-out becomes 0.5.
            If wAudioEvent.FadeIN_LengthBeats > newLengthB - wAudioEvent.FadeOUT_LengthBeats Then
                ev.FadeOUT_LengthBeats = newLengthB - wAudioEvent.FadeIN_LengthBeats
                If ev.FadeOUT_LengthBeats <= 0 Then ev.FadeOUT_LengthBeats = 0
            End If

            If wAudioEvent.FadeIN_LengthBeats > newLengthB Then wAudioEvent.FadeIN_LengthBeats = newLengthB
            '`~end limit length

            'update length
            Dim EndSample As Long
            Dim StartSample As Long
            Dim TempoMapIdx As Integer = 0

            ' StartSample holds the start sample and EndSample the new end sample.
            ' Their difference is the new length.
            StartSample = Project.AudioEngine.MidiClock.GetSample_From_BeatN(wAudioEvent.BeatPos, TempoMapIdx)
            EndSample = Project.AudioEngine.MidiClock.GetSample_From_BeatN(EndB, TempoMapIdx)

            ' The new end in ms is StartSampleMS plus the sample span of start..EndB converted to
            ' ms, so the source audio is read for exactly the new beat length.
            wAudioEvent.EndSampleMS = wAudioEvent.StartSampleMS + ((EndSample - StartSample) / AudioEngine.AE.SampleRate * 1000)
        Else
            'midi
            Dim wEvent As AudioEngine.MidiEvent = ev
            wEvent.Length += DifBeats
            If wEvent.Length < ConstantsAndTypes.MinEventSizeBEATS Then wEvent.Length = ConstantsAndTypes.MinEventSizeBEATS
        End If
    End Sub

    ''' <summary>
    ''' Moves the event start by DifBeats while the end stays put; a positive DifBeats trims the
    ''' start. For audio events StartSampleMS moves by the same stretch of time, so the remaining
    ''' audio stays at its beat positions.
    ''' </summary>
    Public Sub ResizeEventLeft(ByVal EventID As Long, ByVal DifBeats As Double, Optional ByVal ChannelID As Long = -1)
        If ChannelID <> -1 Then MoveEvent_PrevChannelID = ChannelID
        Dim ev As Object = Project.Util.FindEvent(EventID, MoveEvent_PrevChannelID)

        If ev Is Nothing Then Exit Sub

        'resize event left
        If TypeOf ev Is AudioEngine.WaveEventClass Then
            'audio event
            Dim wAudioEvent As AudioEngine.WaveEventClass = ev
            Dim clock As AudioEngine.MidiClock = Project.AudioEngine.MidiClock
            Dim newStartB As Double = ev.BeatPos + DifBeats  'new start beatpos after resize
            Dim EndB As Double = ev.GetEndBeatN(clock)

            Dim startSample = clock.GetSample_From_BeatN(ev.BeatPos, 0)
            Dim newStartSample As Long = clock.GetSample_From_BeatN(ev.BeatPos + DifBeats, 0)
            ' ShiftSecs is negative when the start moves right. For example, a move 0.5 s later
            ' gives ShiftSecs -0.5, and StartSampleMS goes from 500 to 1000.
            Dim ShiftSecs As Double = (startSample - newStartSample) / clock.SampleRate

            ' The start is floored at beat 0 by limiting DifBeats to -BeatPos, and the shift in
            ' time is then recomputed to match.
            If newStartB < 0 Then
                DifBeats = -ev.BeatPos
                newStartB = 0
                startSample = clock.GetSample_From_BeatN(ev.BeatPos, 0)
                newStartSample = clock.GetSample_From_BeatN(ev.BeatPos + DifBeats, 0)
                ShiftSecs = (startSample - newStartSample) / clock.SampleRate
            End If

            'limit length
            If EndB - newStartB < ConstantsAndTypes.MinEventSizeBEATS Then
                newStartB = EndB - ConstantsAndTypes.MinEventSizeBEATS
                startSample = clock.GetSample_From_BeatN(ev.BeatPos, 0)
                newStartSample = clock.GetSample_From_BeatN(newStartB, 0)
                ShiftSecs = (startSample - newStartSample) / clock.SampleRate
            End If

            'apply
            wAudioEvent.BeatPos = newStartB

            wAudioEvent.StartSampleMS -= ShiftSecs * 1000

            'correct length
            Dim newtotalLength As Double = wAudioEvent.GetEndBeatN(Project.AudioEngine.MidiClock) - wAudioEvent.BeatPos
            With wAudioEvent
                ' Unlike ResizeEventRight, here the fade-in gives way first, never below 0, and
                ' then the fade-out is capped at the new length.
                If .FadeIN_LengthBeats > newtotalLength - .FadeOUT_LengthBeats Then
                    .FadeIN_LengthBeats = newtotalLength - .FadeOUT_LengthBeats
                    If .FadeIN_LengthBeats < 0 Then .FadeIN_LengthBeats = 0
                End If

                If .FadeOUT_LengthBeats > newtotalLength Then .FadeOUT_LengthBeats = newtotalLength
            End With
            'end korrektur

        Else
            'midi event
            Dim wEvent As AudioEngine.MidiEvent = ev

            'limit length
            Dim newLengthB As Double = wEvent.Length - DifBeats
            Dim newStartB As Double = wEvent.BeatN + DifBeats

            ' The end stays fixed. For example, with start 2 and length 4, DifBeats -3 gives start
            ' 0 and length 6, while DifBeats 5 gives start 6 - MinEventSizeBEATS and the minimum
            ' length.
            If newStartB < 0 Then
                newStartB = 0
                newLengthB = wEvent.Length + wEvent.BeatN
            ElseIf newLengthB < ConstantsAndTypes.MinEventSizeBEATS Then
                newStartB = wEvent.Length + wEvent.BeatN - ConstantsAndTypes.MinEventSizeBEATS
                newLengthB = ConstantsAndTypes.MinEventSizeBEATS
            End If

            'apply
            wEvent.Length = newLengthB
            wEvent.BeatN = newStartB
        End If
    End Sub

#End Region

#Region "Crossfade"

    ''' <summary>
    ''' Gathers the selected events of all audio channels, channel boundaries ignored, and orders
    ''' them with events.Sort. Where a later event starts before the current one ends and ends after
    ''' it, the overlap becomes the current event's fade-out and the later event's fade-in. For
    ''' example, with events spanning 0..8 and 6..12, both fades become 2. Events lying wholly
    ''' inside the current event are skipped.
    ''' </summary>
    Public Sub CrossfadeSelectedEvents()
        Dim events As New List(Of AudioEngine.WaveEventClass)

        'Add all selected events into a list
        For Each ach As AudioChannel In Project.AudioChannels
            For Each ev As AudioEngine.WaveEventClass In ach.AudioEngineEvents.EventsList
                If ev.Selected Then events.Add(ev)
            Next
        Next
        'sort
        events.Sort()

        Dim currentEvent As AudioEngine.WaveEventClass
        Dim currentEventEndBeatN As Double
        Dim crossfaded As Boolean

        For i As Integer = 0 To events.Count - 1
            crossfaded = False
            currentEvent = events.Item(i)
            currentEventEndBeatN = currentEvent.GetEndBeatN(Project.AudioEngine.MidiClock)
            For j As Integer = i + 1 To events.Count - 1
                Dim testEvent As AudioEngine.WaveEventClass = events.Item(j)
                ' Stopping at the first event that starts at or after the current end relies on
                ' the sort placing events by start beat.
                If testEvent.BeatPos >= currentEventEndBeatN Then Exit For
                Dim testEventEndBeatN As Double = testEvent.GetEndBeatN(Project.AudioEngine.MidiClock)
                If testEventEndBeatN > currentEventEndBeatN Then
                    Dim lengthBeats As Double = currentEventEndBeatN - testEvent.BeatPos
                    If crossfaded = False Then
                        SetFadeOut(currentEvent.ID, lengthBeats)
                        crossfaded = True
                    Else
                        ' When several later events overlap the current one, its fade-out keeps
                        ' the longest overlap.
                        If lengthBeats > currentEvent.FadeOUT_LengthBeats Then SetFadeOut(currentEvent.ID, lengthBeats)
                    End If
                    SetFadeIn(testEvent.ID, lengthBeats)
                End If
            Next
        Next

    End Sub

#End Region

End Class
