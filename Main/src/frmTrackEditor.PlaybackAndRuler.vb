' Part of the track editor form that edits event gain and splits events with undo support, tracks
' recording takes, refreshes VU meters and automation on a timer, draws the time ruler and grid,
' and moves the playback cursor. Gain and split edits act on the brush area in brush mode,
' otherwise on each channel's selected events, and all channel snapshots from one call are bundled
' into a single undo step. Recording events are created when recording starts, their snapshots are
' disabled when it stops, and they are cleared only when playback stops. UpdateRuler fills
' ViewGridXPos while painting the ruler, and evPaintGrid later reads it to draw matching vertical
' grid lines.
Imports AudioEngine
Imports GUIControls
Imports System.Threading

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cursor that util_SetTracksCopyMode shows over the track area while a move is in copy mode;
    ''' it is shared by all instances of the form.
    ''' </summary>
    Private Shared ArrowCopyCursor As Cursor

    ''' <summary>
    ''' Smoothed dB readings per channel ID, carried between VUMeterTimer ticks; an entry is created
    ''' on a channel's first tick.
    ''' </summary>
    Private VU_PrevLevels As New Dictionary(Of Long, Double())

    Dim WithEvents wfrmVideo As frmVideoPreview

    ''' <summary>
    ''' Sets the gain of events to NewGain, either over each channel's brush area or for each
    ''' selected event, and records one undo step covering every changed channel.
    ''' </summary>
    Public Sub ChangeEventsGain(NewGain As Double)
        Dim Undo As New UndoClass
        Undo.ChannelID = 0
        Undo.UndoType = UndoState.UndoStateTypeENUM.Events
        Undo.Title = "change event(s) gain"

        ' In brush mode a channel is only touched when it has a non-empty brush area and editable
        ' events.
        If wMode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush Then
            For Each ch As ChannelData In Channels
                If Not ch.TrackEventsCtrl.BrushArea.Empty AndAlso ch.TrackEventsCtrl.EventsEditable Then
                    Dim EventsObj As AudioEngine.iEventsCommonFunctions = CType(CType(wProject.Channel(ch.ID), ChannelParentClass).EventsObj, AudioEngine.iEventsCommonFunctions)
                    EventsObj.LockEventList()
                    Dim State As New UndoState.EventsCopy
                    ' The snapshot is taken before the edit; it is kept for undo only when the
                    ' brush call reports a change.
                    State.SaveState(wProject, ch.ID)
                    ' 10 / ViewPixelsPerBeat is ten pixels expressed in beats; at 20 pixels per
                    ' beat it is 0.5 beats.
                    If wProject.Edit.Events.Brush_SetEventsGain(ch.ID, ch.TrackEventsCtrl.BrushArea.StartBeatN, ch.TrackEventsCtrl.BrushArea.EndBeatN, 10 / ViewPixelsPerBeat, NewGain) Then
                        Undo.States.Add(State)
                    End If
                    EventsObj.UnLockEventList()
                    UpdateChannelEvents(ch.ID)
                End If
            Next
        Else
            For Each ch As ChannelData In Channels
                Dim EventsObj As AudioEngine.iEventsCommonFunctions = CType(CType(wProject.Channel(ch.ID), ChannelParentClass).EventsObj, AudioEngine.iEventsCommonFunctions)
                Dim SelectedIDs As List(Of Long) = EventsObj.GetSelectedEventsIDs()
                ' Channels with no selected events get no snapshot. When events are selected, the
                ' snapshot is added before the edit whether or not any gain actually changes.
                If SelectedIDs.Count > 0 Then
                    Dim State As New UndoState.EventsCopy
                    State.SaveState(wProject, ch.ID)
                    Undo.States.Add(State)
                    EventsObj.LockEventList()
                    For Each EventID As Long In SelectedIDs
                        wProject.Edit.Events.SetEventGain(EventID, NewGain, ch.ID)
                    Next
                    EventsObj.UnLockEventList()
                    UpdateChannelEvents(ch.ID)
                End If
            Next
        End If

        ' Without any state there is nothing to undo, so no empty undo entry is pushed.
        If Undo.States.Count > 0 Then
            wProject.Undo.AddUndo(Undo)
        End If
    End Sub

    ''' <summary>
    ''' Splits events, either over each brush area or at the playback cursor for each selected
    ''' event, and records the channels that changed as one undo step.
    ''' </summary>
    Private Sub pvSplitSelectedEvents()
        Dim Undo As New UndoClass
        Undo.ChannelID = 0
        Undo.UndoType = UndoState.UndoStateTypeENUM.Events
        Undo.Title = "split event(s)"

        If wMode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush Then
            For Each ch As ChannelData In Channels
                If Not ch.TrackEventsCtrl.BrushArea.Empty AndAlso ch.TrackEventsCtrl.EventsEditable Then
                    Dim EventsObj As AudioEngine.iEventsCommonFunctions = CType(CType(wProject.Channel(ch.ID), ChannelParentClass).EventsObj, AudioEngine.iEventsCommonFunctions)
                    EventsObj.LockEventList()
                    Dim State As New UndoState.EventsCopy
                    State.SaveState(wProject, ch.ID)
                    If wProject.Edit.Events.Brush_SplitEvents(ch.ID, ch.TrackEventsCtrl.BrushArea.StartBeatN, ch.TrackEventsCtrl.BrushArea.EndBeatN) Then
                        Undo.States.Add(State)
                    End If
                    EventsObj.UnLockEventList()
                    UpdateChannelEvents(ch.ID)
                End If
            Next
        Else
            For Each ch As ChannelData In Channels
                Dim EventsObj As AudioEngine.iEventsCommonFunctions = CType(CType(wProject.Channel(ch.ID), ChannelParentClass).EventsObj, AudioEngine.iEventsCommonFunctions)
                Dim SelectedIDs As List(Of Long) = EventsObj.GetSelectedEventsIDs()
                ' Guards against adding the same snapshot again when several selected events on
                ' one channel are split.
                Dim StateAdded As Boolean = False
                If SelectedIDs.Count > 0 Then
                    Dim State As New UndoState.EventsCopy
                    State.SaveState(wProject, ch.ID)
                    EventsObj.LockEventList()
                    For Each EventID As Long In SelectedIDs
                        ' Each selected event is split at the playback cursor position. Events the
                        ' cursor does not cross presumably return False and leave the undo state
                        ' untouched.
                        If wProject.Edit.Events.SplitEvent(EventID, PlaybackCursor.Position, ch.ID, 0) AndAlso Not StateAdded Then
                            StateAdded = True
                            Undo.States.Add(State)
                        End If
                    Next
                    EventsObj.UnLockEventList()
                    UpdateChannelEvents(ch.ID)
                End If
            Next
        End If

        If Undo.States.Count > 0 Then
            wProject.Undo.AddUndo(Undo)
        End If
    End Sub

    ''' <summary>
    ''' Forwards a selection change to music audio channels and stops at the first control whose
    ''' SelectEvent returns True.
    ''' </summary>
    Public Sub MusicTab_SelectEvent(EventID As Long, Selected As Boolean)
        For Each ch As ChannelData In Channels
            If ch.IsAudioChannel AndAlso ch.AudioChannel.IsMusicChannel AndAlso ch.TrackEventsCtrl.SelectEvent(EventID, Selected) Then
                Return
            End If
        Next
    End Sub

    Private Sub wProject_ClearEventSelection(Sender As Object) Handles wProject.ClearEventSelection
        evClearSelection()
    End Sub

    ''' <summary>
    ''' Answers the project's request for a channel's brush area. If no channel matches ChannelID,
    ''' Area keeps the value the caller passed in.
    ''' </summary>
    Private Sub wProject_RequestBrushArea(ChannelID As Long, ByRef Area As GFTrackEventsCtrlParentClass.BrushAreaStruct) Handles wProject.RequestBrushArea
        For Each ch As ChannelData In Channels
            If ch.ID = ChannelID Then
                Area = ch.TrackEventsCtrl.BrushArea
                Return
            End If
        Next
    End Sub

    Private Sub util_SetTracksHighlight(HighlightSelected As Boolean)
        For Each ch As ChannelData In Channels
            ch.TrackEventsCtrl.Highlight_Selected = HighlightSelected
        Next
    End Sub

    ''' <summary>
    ''' Switches copy mode on both the events control and its automation editor for every channel,
    ''' so all tracks stay in the same mode. When ChangeCursor is set, it also swaps the cursor
    ''' between ArrowCopyCursor and the default one.
    ''' </summary>
    Private Sub util_SetTracksCopyMode(CopyMode As Boolean, ChangeCursor As Boolean)
        Dim NewCursor As Cursor
        For Each ch As ChannelData In Channels
            ch.TrackEventsCtrl.Move_CopyMode = CopyMode
            ch.TrackEventsCtrl.AutomationEditor.Move_CopyMode = CopyMode
        Next

        If ChangeCursor Then
            If CopyMode Then
                NewCursor = ArrowCopyCursor
            Else
                NewCursor = Cursors.Default
            End If
            CType(GfControlContainer1, Control).Cursor = NewCursor
            GFAudioTrackEventsCtrl.DefaultCursor = NewCursor
            GFMidiTrackEventsCtrl.DefaultCursor = NewCursor
            GFWaveformCtrl.DefaultCursor = NewCursor
        End If
    End Sub

    ''' <summary>
    ''' Polls the Ctrl key while events are being moved, so pressing or releasing it switches
    ''' between move and copy during the drag.
    ''' </summary>
    Private Sub Move_CheckKeysTimer_Tick(sender As Object, e As EventArgs) Handles Move_CheckKeysTimer.Tick
        If MouseHandlingMode = MouseHandlingMode_Enum.MoveEvents AndAlso MoveStarted Then
            Dim CopyMode As Boolean = Util.IsCtrlKeyPressed()
            ' All tracks share one copy flag, so the first track's value stands for all of them.
            ' Tracks are updated only when the key state differs, which avoids resetting the
            ' cursor on every tick.
            If util_GetFirstTrack_CopyMode() <> CopyMode Then
                util_SetTracksCopyMode(CopyMode, True)
            End If
            ' A call with a Nothing sender updates the mode without asking for an events view
            ' refresh.
            If sender IsNot Nothing Then
                wProject.Edit.UpdateEventsView(New Object, -1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the copy flag of the first channel, or False when there are no channels.
    ''' </summary>
    Private Function util_GetFirstTrack_CopyMode() As Boolean
        For Each ch As ChannelData In Channels
            Return ch.TrackEventsCtrl.Move_CopyMode
        Next
        Return False
    End Function

    Private Sub wProject_evStartPlayback(Cursor As PlaybackCursor) Handles wProject.evStartPlayback
        PrevTempoMap = 0
    End Sub

    ''' <summary>
    ''' For each record-armed audio channel, turns on the engine's recording snapshot and adds a new
    ''' recording event for this take, starting at the cursor position.
    ''' </summary>
    Private Sub wProject_evStartRecording(Cursor As PlaybackCursor) Handles wProject.evStartRecording
        For Each ch As ChannelData In Channels
            If ch.IsAudioChannel Then
                Dim AudioCh As AudioChannel = wProject.AudioChannel(ch.ID)
                If AudioCh.Record Then
                    Dim Ctrl As GFAudioTrackEventsCtrl = CType(ch.TrackEventsCtrl, GFAudioTrackEventsCtrl)
                    With AudioCh.AudioEngineChannel
                        .RecordingSnapshot.Enabled = True
                        If .RecordingSnapshot.TotalData > 0 AndAlso Ctrl.recordingEvents.Count > 0 Then
                            ' The live snapshot is about to be reset for the new take. The
                            ' previous take gets a clone so it keeps its data. This is skipped
                            ' when recordingEvents holds no event.
                            Dim Snapshot As AudioEngine.AudioChannel.WaveSnapshot = CType(AudioCh.AudioEngineChannel.RecordingSnapshot.Clone(), AudioEngine.AudioChannel.WaveSnapshot)
                            With Ctrl.recordingEvents(Ctrl.recordingEvents.Count - 1)
                                .EngineSnapshot = Snapshot
                                CType(.WaveSnapshot, RecWavesnapshot).SourceSnapshot = Snapshot
                            End With
                        End If
                        ' The counter restarts at the engine's current playback sample position.
                        ' The clone above must be made first, or the previous take would be left
                        ' pointing at reset data.
                        .RecordingSnapshot.ResetDataCounter(wProject.AudioEngine.PlaybackSamplePos)

                        Dim RecEvent As New GFAudioTrackEventsCtrl.RecordingEvent
                        ' Every record mode except Overlap marks the take as punch-in.
                        If wProject.Settings.RecordMode <> Project_Settings.RecordModeENUM.Overlap Then
                            RecEvent.PunchInMode = True
                        End If
                        RecEvent.EngineSnapshot = .RecordingSnapshot
                        RecEvent.StartBeatN = Cursor.Position
                        RecEvent.Project = wProject
                        RecEvent.RecordingNumber = wProject.Settings.RecordingCounter
                        RecEvent.WaveSnapshot = New RecWavesnapshot(.RecordingSnapshot)
                        ' The input device ID carries a stereo bit; when it is set the take gets
                        ' two channels, otherwise one.
                        If (AudioCh.InputDeviceID And Project_Audio.StereoFlag) <> 0 Then
                            RecEvent.WaveSnapshot.Channels = 2
                        Else
                            RecEvent.WaveSnapshot.Channels = 1
                        End If
                        Ctrl.recordingEvents.Add(RecEvent)
                    End With
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only stops data capture on armed channels. The recording events stay visible until playback
    ''' stops.
    ''' </summary>
    Private Sub wProject_evStopRecording(Cursor As PlaybackCursor) Handles wProject.evStopRecording
        For Each ch As ChannelData In Channels
            If ch.IsAudioChannel Then
                Dim AudioCh As AudioChannel = wProject.AudioChannel(ch.ID)
                If AudioCh.Record Then
                    With AudioCh.AudioEngineChannel
                        .RecordingSnapshot.Enabled = False
                    End With
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Once playback ends, automated values are pushed to the controllers one last time. On audio
    ''' channels, the takes' recording events are dropped from both the list and the control, and
    ''' the track is redrawn.
    ''' </summary>
    Private Sub wProject_evStopPlayback(Cursor As PlaybackCursor) Handles wProject.evStopPlayback
        For Each ch As ChannelData In Channels
            If ch.IsAudioChannel Then
                ch.AudioController.UpdateAutomatedProperties()
                CType(ch.TrackEventsCtrl, GFAudioTrackEventsCtrl).recordingEvents.Clear()
                ch.TrackEventsCtrl.RemoveRecordingEvents()
                ch.TrackEventsCtrl.Redraw()
            Else
                ch.MidiController.UpdateAutomatedProperties()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Timer that updates each audio channel's VU meter with smoothed levels. While playing or
    ''' recording and not idle, it also refreshes automated properties on all channels.
    ''' </summary>
    Private Sub VUMeterTimer_Tick(sender As Object, e As EventArgs) Handles VUMeterTimer.Tick
        Dim Recording, UpdateAutomation As Boolean
        Dim dBL, dBR, RECdBL, RECdBR As Double

        If wProject IsNot Nothing Then
            ' Automation is only refreshed while the project is playing or recording and is not
            ' idle.
            UpdateAutomation = wProject.IsPlayingOrRecording And Not wProject.IsIdle
            Recording = wProject.IsRecording

            For Each ch As ChannelData In Channels
                If ch.IsAudioChannel Then
                    ' Each channel keeps its own previous readings: L, R, record L, record R.
                    ' They start at -100 dB as a floor, since 0 dB means full scale.
                    Dim PrevLevels As Double() = Nothing
                    If Not VU_PrevLevels.TryGetValue(ch.ID, PrevLevels) Then
                        PrevLevels = New Double() {-100.0#, -100.0#, -100.0#, -100.0#}
                        VU_PrevLevels(ch.ID) = PrevLevels
                    End If
                    With wProject.AudioChannel(ch.ID).AudioEngineChannel
                        dBL = AudioEngine.dB_Functions.Get_dB_from_Value(.AverageLevel_Left)
                        dBR = AudioEngine.dB_Functions.Get_dB_from_Value(.AverageLevel_Right)
                        ' Rising levels are shown at once, but falling levels move halfway toward
                        ' the new reading on each tick. For example, from -10 dB a reading of -30
                        ' dB shows as -20 dB, then -25 dB.
                        If dBL < PrevLevels(0) Then
                            dBL = (PrevLevels(0) + dBL) / 2
                        End If
                        If dBR < PrevLevels(1) Then
                            dBR = (PrevLevels(1) + dBR) / 2
                        End If
                        PrevLevels(0) = dBL
                        PrevLevels(1) = dBR
                        ' The engine's averages are cleared after each read, so the next tick only
                        ' measures audio since this one.
                        .Clear_AverageLevel()
                    End With

                    ' The recording meters read -100 dB unless the channel is armed.
                    RECdBL = -100
                    RECdBR = -100
                    If ch.AudioChannel.Record Then
                        If Recording Then
                            ' Recording events are updated only while actually recording, even
                            ' though the levels of armed channels are always read.
                            ch.TrackEventsCtrl.UpdateRecordingEvents()
                        End If
                        With wProject.AudioChannel(ch.ID).AudioEngineChannel
                            RECdBL = AudioEngine.dB_Functions.Get_dB_from_Value(.REC_AverageLevel_Left)
                            RECdBR = AudioEngine.dB_Functions.Get_dB_from_Value(.REC_AverageLevel_Right)
                            If RECdBL < PrevLevels(2) Then
                                RECdBL = (PrevLevels(2) + RECdBL) / 2
                            End If
                            If RECdBR < PrevLevels(3) Then
                                RECdBR = (PrevLevels(3) + RECdBR) / 2
                            End If
                            PrevLevels(2) = RECdBL
                            PrevLevels(3) = RECdBR
                            .Clear_RecAverageLevel()
                        End With
                    End If
                    ch.AudioController.SetVUMeterValue(dBL, dBR, RECdBL, RECdBR)
                End If

                If UpdateAutomation Then
                    If ch.IsAudioChannel Then
                        ch.AudioController.UpdateAutomatedProperties()
                    Else
                        ch.MidiController.UpdateAutomatedProperties()
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the ruler fonts in pixel units scaled for DPI and scales the pen width. Because it
    ''' scales the current sizes, each further call would scale them again.
    ''' </summary>
    Private Sub ScaleToDPI_Ruler()
        ' If creating a font fails, the exception is swallowed and the previous fonts stay in use.
        Try
            RulerTimeCaptionFont = New Font(RulerTimeCaptionFont.Name.ToString(), GUIControls.DPI.ScaleY(CInt(RulerTimeCaptionFont.Size)), RulerTimeCaptionFont.Style, GraphicsUnit.Pixel)
            RulerTimeCaptionFontBold = New Font(RulerTimeCaptionFontBold.Name.ToString(), GUIControls.DPI.ScaleY(CInt(RulerTimeCaptionFontBold.Size)), RulerTimeCaptionFontBold.Style, GraphicsUnit.Pixel)
        Catch ex As Exception
        End Try
        RulerPen.Width = GUIControls.DPI.ScaleX(1)
    End Sub

    ''' <summary>
    ''' Draws the ruler tick marks for the visible beat range, one time-signature segment at a time,
    ''' and then draws captions that do not overlap. It also records in ViewGridXPos the tick level
    ''' at each pixel column, for evPaintGrid.
    ''' </summary>
    Private Sub UpdateRuler(e As PaintEventArgs)
        ' Old grid levels are cleared so that columns without a tick this time read as zero.
        Array.Clear(ViewGridXPos, 0, ViewGridXPos.Count)

        Dim Captions As List(Of pvRulerCaptionData)
        Dim EndBeat As Double
        Dim n As Integer
        Dim X0 As Integer = EventsStartX
        Dim NextBeat As Double
        Dim NextTS As Project_Settings.TimeSignatureView
        Dim TSBeat As Double = 0
        Dim TempoMapIdx As Integer
        Dim TS As Project_Settings.TimeSignatureView
        Dim Beat, StartBeat As Double
        Dim Level As Integer
        Dim StepBeats As Double
        Dim LineY, X As Integer
        Dim Visible As Boolean
        Dim CaptionFont As Font
        Dim CaptionText As String
        Dim IsBar As Boolean
        Dim k As Integer

        ' Takes the first time signature in list order that starts at or before the left edge of
        ' the view. n then points to the entry after it, which marks the next segment boundary.
        With wProject.TimeSignatureList
            For n = 0 To .Count - 1
                If .Item(n).BeatN <= ViewBeatPos Then
                    TSBeat = .Item(n).BeatN
                    TS = wProject.Settings(.Item(n).ID)
                    n += 1
                    Exit For
                End If
            Next
        End With

        If TS Is Nothing Then
            Throw New Exception("UpdateRuler::TimeSignatureList is empty")
        End If

        Captions = New List(Of pvRulerCaptionData)
        ' EndBeat is the beat at the right edge of the container; it is used as the end of the
        ' last segment.
        EndBeat = ViewBeatPos + (CType(GfControlContainer1, Control).Width - EventsStartX) / ViewPixelsPerBeat
        TempoMapIdx = 0

        With wProject.TimeSignatureList
            ' The pass with n equal to Count draws the final segment, which ends one beat past
            ' EndBeat.
            Do While n <= .Count
                NextBeat = EndBeat + 1
                If n < .Count Then
                    NextBeat = .Item(n).BeatN
                    NextTS = wProject.Settings(.Item(n).ID)
                End If

                ' Three levels: level 1 uses the view grid step, and levels 2 and 3 use the time
                ' signature's two pen steps. Higher levels get taller lines and are processed
                ' later, so they overwrite lower levels in ViewGridXPos at shared pixels.
                For Level = 1 To 3
                    Select Case Level
                        Case 1
                            StepBeats = ViewGridStepBeats
                            LineY = CInt(RulerPanel.ClientRectangle.Height * 0.8)
                        Case 2
                            StepBeats = TS.HPenBeats
                            LineY = CInt(RulerPanel.ClientRectangle.Height * 0.7)
                        Case 3
                            StepBeats = TS.HPen2Beats
                            LineY = CInt(RulerPanel.ClientRectangle.Height * 0.5)
                    End Select

                    If StepBeats <> 0 Then
                        ' The first tick is aligned to the segment start rather than to beat 0.
                        ' For example, with TSBeat 4, step 4 and ViewBeatPos 10.5, Int(6.5 / 4) is
                        ' 1, so StartBeat is 8. That tick falls left of the view and is skipped by
                        ' the X >= 0 test.
                        If ViewBeatPos > TSBeat Then
                            StartBeat = Int((ViewBeatPos - TSBeat) / StepBeats) * StepBeats
                            StartBeat += TSBeat
                        Else
                            StartBeat = TSBeat
                        End If

                        For Beat = StartBeat To NextBeat Step StepBeats
                            ' X is measured from the start of the events area; ViewGridXPos is
                            ' indexed by this value before X0 shifts it into panel coordinates for
                            ' drawing.
                            X = CInt((Beat - ViewBeatPos) * ViewPixelsPerBeat)
                            If X >= 0 Then
                                ViewGridXPos(X) = CByte(Level)
                                X += X0
                                e.Graphics.DrawLine(RulerPen, X, LineY, X, RulerPanel.ClientRectangle.Height)
                                ' Only level 2 and 3 ticks get captions. The time in seconds is
                                ' computed only for the minutes/seconds format, sharing one tempo
                                ' map index across the calls.
                                If Level > 1 Then
                                    Dim Caption As New pvRulerCaptionData(X, Beat, Level)
                                    If wProject.TrackEditorSettings.RulerFormat = frmTrackEditorSettings.RulerFormatEnum.MinutesSecs Then
                                        Caption.Secs = wProject.AudioEngine.MidiClock.GetSample_From_BeatN(Beat, TempoMapIdx) / AudioEngine.AE.SampleRate
                                    End If
                                    Captions.Add(Caption)
                                End If
                            End If
                        Next
                    End If
                Next

                ' Moves on to the next time-signature segment, which starts where this one ended.
                TS = NextTS
                TSBeat = NextBeat
                n += 1
            Loop
        End With

        Captions.Sort()

        ' Captions are chosen greedily in sorted order. Each one is drawn only if Intersects
        ' reports no overlap with any caption already drawn earlier in the list.
        For n = 0 To Captions.Count - 1
            Dim Caption As pvRulerCaptionData = Captions(n)
            CaptionFont = RulerTimeCaptionFont
            ' In bar/beat format, captions that fall on a bar use the bold font. In
            ' minutes/seconds format, captions use the regular font and the seconds stored
            ' earlier.
            If wProject.TrackEditorSettings.RulerFormat = frmTrackEditorSettings.RulerFormatEnum.BarBeats Then
                CaptionText = wProject.Util.GetBarBeatsCaption(Caption.Value, IsBar)
                If IsBar Then
                    CaptionFont = RulerTimeCaptionFontBold
                End If
                Caption.TextSize = e.Graphics.MeasureString(CaptionText, CaptionFont)
            Else
                CaptionText = Util.GetMinutesSecsCaption(Caption.Secs, False, False)
                Caption.TextSize = e.Graphics.MeasureString(CaptionText, RulerTimeCaptionFont)
            End If

            Visible = True
            With Caption
                For k = n - 1 To 0 Step -1
                    If Captions(k).Displayed AndAlso .Intersects(Captions(k)) Then
                        Visible = False
                        Exit For
                    End If
                Next
            End With

            If Visible Then
                e.Graphics.DrawString(CaptionText, CaptionFont, Brushes.Black, Caption.X, 2)
                Caption.Displayed = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' The ruler content is drawn first, then the frame and the bottom line on top of it.
    ''' </summary>
    Private Sub RulerPanel_Paint(sender As Object, e As PaintEventArgs) Handles RulerPanel.Paint
        UpdateRuler(e)
        e.Graphics.DrawRectangle(Pens.Gold, RulerPanel.ClientRectangle)
        e.Graphics.DrawLine(Pens.DimGray, 0, RulerPanel.ClientRectangle.Height - 1, RulerPanel.ClientRectangle.Width, RulerPanel.ClientRectangle.Height - 1)
    End Sub

    ''' <summary>
    ''' Clicks on a child control are left to that control; only clicks on empty container space
    ''' move the playback cursor.
    ''' </summary>
    Private Sub GfControlContainer1_MouseDown(sender As Object, e As MouseEventArgs) Handles GfControlContainer1.MouseDown
        For Each ChildCtrl As GFControlClass In GfControlContainer1.ChildControls
            If ChildCtrl.Rect.Contains(e.X, e.Y) Then
                Return
            End If
        Next
        evClickPlaybackCursor(Nothing, e.X)
    End Sub

    ''' <summary>
    ''' Draws vertical grid lines across a track by reading the per-pixel levels that UpdateRuler
    ''' stored, so it depends on the ruler having been painted for the current view. A level is
    ''' drawn only when GridView enables it, using that level's pen.
    ''' </summary>
    Private Sub evPaintGrid(Sender As GFTrackEventsCtrlParentClass, e As PaintEventArgs)
        Dim StartX As Integer
        Dim TopY As Integer = Sender.Rect.Y + 1
        Dim BottomY As Integer = Sender.Rect.Bottom

        StartX = e.ClipRectangle.X
        ' Columns left of the events area have no grid entry, so the scan never starts before
        ' EventsStartX.
        If StartX - EventsStartX < 0 Then
            StartX = EventsStartX
        End If

        Dim GridX, i As Integer
        For i = StartX To e.ClipRectangle.Right
            GridX = i - EventsStartX
            If ViewGridXPos(GridX) > 0 AndAlso wProject.Settings.GridView(ViewGridXPos(GridX)) Then
                e.Graphics.DrawLine(ViewGridPens(ViewGridXPos(GridX)), i, TopY, i, BottomY)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Converts a panel X position to a beat and moves the playback cursor there, snapping down to
    ''' AlignXValue when it is set. For example, with EventsStartX 100, X 300, 20 pixels per beat
    ''' and ViewBeatPos 8, the beat is 18, and with AlignXValue 4 it snaps to 16.
    ''' </summary>
    Private Sub evClickPlaybackCursor(Sender As Object, X As Integer)
        Dim NewPos As Double = (X - EventsStartX) / ViewPixelsPerBeat + ViewBeatPos
        If AlignXValue <> 0 Then
            NewPos = Int(NewPos / AlignXValue) * AlignXValue
        End If
        PlaybackCursor.SetPosition(NewPos)
    End Sub

    Private Sub RulerPanel_MouseUp(sender As Object, e As MouseEventArgs) Handles RulerPanel.MouseUp
        If e.Button = MouseButtons.Left Then
            evClickPlaybackCursor(Me, e.X)
        End If
    End Sub

    ''' <summary>
    ''' When the cursor leaves the visible range while following is on, a scroll request is stored
    ''' in frmThreadTimer.Tag under its lock. The target is two beats before the cursor, as a whole
    ''' number. Otherwise the events are redrawn. In every case the video preview is told the new
    ''' time in seconds.
    ''' </summary>
    Private Sub PlaybackCursor_PositionChanged(NewPos As Double, PlayerChange As Boolean) Handles PlaybackCursor.PositionChanged
        Dim ScrollPos, Secs As Double

        If wProject.TrackEditorSettings.FollowCursor And Not EvHandling_CancelAutoScroll Then
            SyncLock frmThreadTimer_Lock
                If NewPos < ViewBeatPos Or NewPos > ViewBeatPos + (CType(GfControlContainer1, Control).Width - EventsStartX) / ViewPixelsPerBeat Then
                    ' No scroll is requested while the scrollbar is disabled, unless the project
                    ' is recording.
                    If HScrollBar1.Enabled Or Project.IsRecording Then
                        ScrollPos = NewPos - 2
                        frmThreadTimer.Tag = "ChangeHScrollValue/" & CInt(ScrollPos)
                    End If
                Else
                    UpdateAllChannelsEvents(True)
                End If
            End SyncLock
        Else
            UpdateAllChannelsEvents(True)
        End If

        ' Seconds are found by converting the beat to a sample position with tempo map index 0 and
        ' dividing by the engine sample rate.
        Secs = wProject.AudioEngine.MidiClock.GetSample_From_BeatN(NewPos, 0) / AudioEngine.AE.SampleRate
        wProject_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.PosChanged, New Project_VideoInfo.MessageData_PosChanged(Secs))
    End Sub

    ''' <summary>
    ''' The scrollbar range follows the project length, and the bar is disabled when the length is
    ''' zero or less.
    ''' </summary>
    Private Sub wProject_ProjectLengthChanged(Sender As Object) Handles wProject.ProjectLengthChanged
        Dim ProjectLength As Double = wProject.Util.GetProjectLength()
        If ProjectLength > 0 Then
            HScrollBar1.Maximum = CInt(ProjectLength)
            HScrollBar1.Enabled = True
        Else
            HScrollBar1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The property owns the cached bitmap: setting a new value disposes the previous one, so a
    ''' bitmap must not be used after it has been replaced.
    ''' </summary>
    Private Property VideoBar_CacheBitmap As Bitmap
        Get
            Return wVideoBar_CacheBitmap
        End Get
        Set(value As Bitmap)
            If wVideoBar_CacheBitmap IsNot Nothing Then
                wVideoBar_CacheBitmap.Dispose()
            End If
            wVideoBar_CacheBitmap = value
        End Set
    End Property

    ''' <summary>
    ''' Reports whether a video preview form is currently referenced.
    ''' </summary>
    Public Function IsVideoVisible() As Boolean
        Return Not (wfrmVideo Is Nothing)
    End Function

End Class
