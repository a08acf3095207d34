' Handles mouse gestures in the track editor: the start routines choose a MouseHandlingMode and
' record where the press happened (position, beat scroll and AddY), and EvHandling_MouseMove turns
' each later pointer position into offsets pushed to every channel's TrackEventsCtrl before it
' redraws. Horizontal offsets are measured from the press and include any scrolling done since, so
' auto-scroll while dragging keeps the dragged item under the pointer. MoveStarted and
' MoveTolerancePixels stop small jitters from starting a move, and the Prev* fields skip work when
' the offset has not changed. Vertical event moves are counted in input audio track numbers taken
' from the project's channel order. A new press while a mode is still active first runs the
' mouse-up handling and then resets the mode to None.
Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form

    'UserControls

    'Class


    'Mouse Handling Variables

    'Move/Resize

    'Move Automation

    'Brush

    ' =====================================================================================
    '  Events
    ' =====================================================================================

    ' =====================================================================================
    '  Private Methods
    ' =====================================================================================
    Private Sub evStartBrush(ByVal Sender As Object, ByVal X As Integer, ByVal Y As Integer)
        ' The press snapshot must be taken before the mode is set, because every later move
        ' computes its offsets from these saved values.
        pvSaveMouseDownStatus(X, Y)
        EvHandling_CancelAutoScroll = True
        MouseHandlingMode = MouseHandlingMode_Enum.Brush
        ' The out-of-range previous X makes sure the first mouse move after the press never
        ' matches it.
        PrevMouseX = -10000

        ' Only a press on a track control limits the brush to a range of tracks starting at that
        ' track. Otherwise Brush_SelectAllTracks keeps whatever value it already had.
        If TypeOf (Sender) Is GFTrackEventsCtrlParentClass Then
            Brush_SelectAllTracks = False
            MouseDownStartTrackID = CType(Sender, GFTrackEventsCtrlParentClass).SourceChannelID
        End If
        PrevDifX = 0
    End Sub

    Private Sub evClearSelection()
        ' Each channel's selection is cleared first, so that handlers of Editor_SelectionChanged,
        ' which is raised only once, see the final empty state.
        For Each ChData In Me.Channels
            ChData.TrackEventsCtrl.ClearSelection()
        Next

        RaiseEvent Editor_SelectionChanged()

    End Sub

    Private Sub pvSaveMouseDownStatus(ByVal X As Integer, ByVal Y As Integer)
        ' ViewBeatPos and AddY are saved with the pixel position so that later moves can add the
        ' scrolling done since the press.
        MouseDownX = X
        MouseDownY = Y
        MouseDownBeatPos = ViewBeatPos
        MouseDownAddY = AddY
    End Sub

    Private Sub evStartResizeRight(ByVal Sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
        EvHandling_CancelAutoScroll = True
        MouseHandlingMode = MouseHandlingMode_Enum.ResizeRight
        ' Resize-right and resize-left share the same setup and differ only in the mode they set.
        pvResizeInit(EventID, X, Y)
    End Sub

    Private Sub pvResizeInit(ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
        pvSaveMouseDownStatus(X, Y)
        ' Resetting MoveStarted makes the drag tolerance check run again, so a plain click on an
        ' edge changes nothing.
        MoveStarted = False
        MoveClickedEventID = EventID
        PrevDifX = 0
    End Sub

    Private Sub evStartResizeLeft(ByVal Sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
        EvHandling_CancelAutoScroll = True
        MouseHandlingMode = MouseHandlingMode_Enum.ResizeLeft
        pvResizeInit(EventID, X, Y)
    End Sub

    Private Sub evStartSelection(ByVal X As Integer, ByVal Y As Integer)
        EvHandling_CancelAutoScroll = True
        MouseHandlingMode = MouseHandlingMode_Enum.SelectionBox
        ' A selection box needs only the press point; the box itself is drawn by the view
        ' invalidation done on each move.
        pvSaveMouseDownStatus(X, Y)
    End Sub

    Private Sub pvClearAllAutoEditor_MovePointsList()

        For Each ChData In Me.Channels
            With ChData.TrackEventsCtrl
                ' Each channel's automation editor drops its MovePointZones so that zones from a
                ' previous drag are not reused.
                .AutomationEditor.MovePointZones = Nothing
            End With
        Next
    End Sub

    Private Sub evStartAutomationMove(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal PointID As Long, ByVal X As Integer, ByVal Y As Integer)
        EvHandling_CancelAutoScroll = True
        ' Old move-point zones are cleared before the mode changes.
        pvClearAllAutoEditor_MovePointsList()
        MouseHandlingMode = MouseHandlingMode_Enum.AutomationMovePoints
        pvSaveMouseDownStatus(X, Y)

        Me.MoveStarted = False
        Me.MoveAutomation_PrevValue = 0
        Me.MoveAutomation_ClickedPointID = PointID

        ' The scale makes a drag across the full height of the clicked control equal to 1.0. For
        ' example, a height of 100 px gives 0.01 per pixel.
        MoveAutomation_Factor = 1 / Sender.Rect.Height

        PrevDifX = 0
        PrevDifY = 0
    End Sub

    Private Sub GfControlContainer1_Preview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef Cancel As Boolean) Handles GfControlContainer1.Preview_MouseDown
        ' A mode still active at a new press means the previous gesture never ended, so its
        ' mouse-up handling is run here with empty arguments before the mode is reset.
        If MouseHandlingMode <> MouseHandlingMode_Enum.None Then
            GfControlContainer1_Preview_MouseUp(Nothing, Nothing, Nothing)
            MouseHandlingMode = MouseHandlingMode_Enum.None
        End If

    End Sub

    Private Sub GfControlContainer1_Preview_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef Cancel As Boolean) Handles GfControlContainer1.Preview_MouseMove
        ' Preview mouse moves from the container all go through the shared handler, which may set
        ' Cancel.
        EvHandling_MouseMove(sender, e, Cancel)
    End Sub

    Private Sub pvScrollIfOutsideBounds(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The horizontal bar moves one step per mouse move while the pointer is past the right
        ' edge or left of the events area.
        If e.X > Me.GfControlContainer1.ClientRectangle.Width Then
            Me.HScrollBar1.Value = FixBound(Me.HScrollBar1.Value + 1, 0, Me.HScrollBar1.Maximum)
        End If
        If e.X < EventsStartX Then
            Me.HScrollBar1.Value = FixBound(Me.HScrollBar1.Value - 1, 0, Me.HScrollBar1.Maximum)
        End If

        ' The bottom trigger zone starts above the client bottom by Panel3's height, so dragging
        ' onto that panel also scrolls down.
        If e.Y > Me.GfControlContainer1.ClientRectangle.Height - Panel3.Height Then
            Me.VScrollBar1.Value = FixBound(Me.VScrollBar1.Value + 4, Me.VScrollBar1.Minimum, Me.VScrollBar1.Maximum)
            ' Setting Value in code does not raise the WinForms Scroll event, so the scroll
            ' handler is called directly to update the view.
            VScrollBar1_Scroll(Me, Nothing)
        End If

        If e.Y < 0 Then
            Me.VScrollBar1.Value = FixBound(Me.VScrollBar1.Value - 4, Me.VScrollBar1.Minimum, Me.VScrollBar1.Maximum)
            VScrollBar1_Scroll(Me, Nothing)
        End If

    End Sub
    Private Sub EvHandling_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef Cancel As Boolean)
        Dim TrackDistance As Integer

        'Auto-scroll if press on event

        If MouseHandlingMode <> MouseHandlingMode_Enum.None Then
            ' Auto-scroll runs for every active mode, and it runs before the offsets are computed
            ' so they use the updated ViewBeatPos.
            pvScrollIfOutsideBounds(e)
        End If

        Select Case MouseHandlingMode
            Case MouseHandlingMode_Enum.AutomationMovePoints

                ' The horizontal offset in pixels adds the beats scrolled since the press,
                ' converted to pixels. For example, dragging 30 px right while the view scrolled 2
                ' beats at 20 px per beat gives 30 + 40 = 70.
                Dim PosDif As Double = (e.X - Me.MouseDownX) + ((Me.ViewBeatPos - Me.MouseDownBeatPos) * ViewPixelsPerBeat)
                Dim PosDifY As Integer = (e.Y - Me.MouseDownY)

                'Controllo reale movimento
                If MoveStarted = False Then
                    ' The drag counts as started once either axis moves more than
                    ' MoveTolerancePixels from the press.
                    If Math.Abs(PosDif) > MoveTolerancePixels Or Math.Abs(PosDifY) > MoveTolerancePixels Then
                        MoveStarted = True
                    End If
                End If

                If MoveStarted = True Then
                    If PosDif <> PrevDifX Or PosDifY <> PrevDifY Then


                        Dim DifY As Double = PrevDifY + (PrevDifY - PosDifY)

                        Dim CtrlDivisor As Double = 1
                        If Util.IsCtrlKeyPressed() Then
                            CtrlDivisor = 3
                        End If

                        ' Only the vertical change since the last handled move is used. With Ctrl
                        ' held it is divided by 3 for finer control, and this applies only to
                        ' steps made while Ctrl is down.
                        DifY = (PosDifY - PrevDifY) / CtrlDivisor

                        ' The change is subtracted because screen Y grows downward, so dragging up
                        ' raises the value. For example, dragging up 30 px with a 100 px control
                        ' gives a vertical difference of 30 × 0.01 = 0.3, or 0.1 with Ctrl held.
                        Me.MoveAutomation_PrevValue -= DifY

                        For Each ChDat In Me.Channels
                            ' Only channels whose automation is both editable and visible receive
                            ' the offsets; the horizontal part is converted to beats and is not
                            ' scaled by Ctrl.
                            If ChDat.TrackEventsCtrl.AutomationEditable = True And ChDat.TrackEventsCtrl.AutomationVisible = True Then
                                With ChDat.TrackEventsCtrl
                                    .AutomationEditor.MoveVertical_DifValue = MoveAutomation_PrevValue * MoveAutomation_Factor
                                    .AutomationEditor.MoveHorizonal_AddBeats = PosDif / ViewPixelsPerBeat
                                    .AutomationEditor.MoveVertical_CaptionPointID = MoveAutomation_ClickedPointID
                                    .Redraw()
                                End With

                            End If
                        Next

                        PrevDifX = PosDif
                        PrevDifY = PosDifY
                    End If
                End If

            Case MouseHandlingMode_Enum.SetFadeIn, MouseHandlingMode_Enum.SetFadeOut

                ' Work is skipped when the pointer X has not changed.
                If PrevMouseX <> e.X Then

                    ' The fade offset is in beats: the pixel drag divided by pixels per beat, plus
                    ' the beats scrolled since the press.
                    Dim PosDif As Double = ((e.X - Me.MouseDownX) / ViewPixelsPerBeat) _
                       + ((Me.ViewBeatPos - Me.MouseDownBeatPos))

                    For Each Ch In Channels
                        If Ch.IsAudioChannel Then
                            If MouseHandlingMode = MouseHandlingMode_Enum.SetFadeIn Then
                                Ch.TrackEventsCtrl.FadeIn_AddBeats = PosDif
                            Else
                                ' The sign is flipped for fade-out, so dragging left (a negative
                                ' offset) gives a positive FadeOut_AddBeats.
                                Ch.TrackEventsCtrl.FadeOut_AddBeats = -PosDif
                            End If

                            Ch.TrackEventsCtrl.UpdateEvents()
                            Ch.TrackEventsCtrl.Redraw()

                        End If
                    Next

                    PrevDifX = PosDif
                    PrevMouseX = e.X
                End If


            Case MouseHandlingMode_Enum.Brush

                ' Both ends are absolute beats: pixels from EventsStartX divided by pixels per
                ' beat, plus the scroll position at that time. For example, with EventsStartX 100,
                ' 20 px per beat, a press at X 140 with the view at beat 8 gives 10 beats, and the
                ' pointer at X 200 gives 13.
                Dim MouseDownBeats As Double = ((Me.MouseDownX - Me.EventsStartX) / ViewPixelsPerBeat) _
                  + ((Me.MouseDownBeatPos))


                Dim NewMouseBeats As Double = ((e.X - Me.EventsStartX) / Me.ViewPixelsPerBeat) _
                  + ((Me.ViewBeatPos))


                ' The two ends are swapped when dragging left, so StartBeatN is never greater than
                ' EndBeatN.
                If MouseDownBeats > NewMouseBeats Then
                    Swap(MouseDownBeats, NewMouseBeats)
                End If

                If Brush_SelectAllTracks = True Then
                    For Each ChData In Me.Channels
                        With ChData.TrackEventsCtrl
                            .BrushArea.StartBeatN = MouseDownBeats
                            .BrushArea.EndBeatN = NewMouseBeats
                            .Redraw()
                        End With
                    Next
                Else
                    'IF NOT SELECT ALL TRACKS
                    Dim HCh As ChannelData = Nothing
                    For Each Ch In Channels
                        With Ch.TrackEventsCtrl
                            ' The hovered channel is found by testing only the pointer's Y against
                            ' each control's Rect, and the first match wins.
                            If .Rect.Contains(.Rect.X, e.Y) Then
                                HCh = Ch
                                GoTo HovChFound
                            End If
                        End With
                    Next
HovChFound:
                    Dim MouseDownTrackID As Long = Me.MouseDownStartTrackID
                    Dim HoveredTrackID As Long = Me.MouseDownStartTrackID
                    ' With no channel under the pointer, the hovered track falls back to the start
                    ' track, so only that track is brushed.
                    If HCh IsNot Nothing Then HoveredTrackID = HCh.ID

                    Dim TrackIDs As New List(Of Long)

                    Dim IsIn As Boolean = False

                    Dim I As Integer
                    ' Walks the display order and collects every track from the first of the two
                    ' IDs to the second, inclusive, whichever comes first. For example, with order
                    ' A,B,C,D, a start at C and the pointer over A, the loop adds A, then B, then
                    ' C, and stops at C.
                    For I = 0 To Me.wProject.ChannelsOrder.Count - 1
                        If IsIn Then TrackIDs.Add(Me.wProject.ChannelsOrder(I))

                        If Me.wProject.ChannelsOrder(I) = MouseDownTrackID OrElse Me.wProject.ChannelsOrder(I) = HoveredTrackID Then
                            If IsIn = True Then
                                Exit For
                            Else
                                TrackIDs.Add(Me.wProject.ChannelsOrder(I))
                                ' When the start track and the hovered track are the same, the
                                ' range is that single track.
                                If MouseDownTrackID = HoveredTrackID Then Exit For
                                IsIn = True

                            End If
                        End If

                    Next

                    For Each ChData In Me.Channels
                        If TrackIDs.Contains(ChData.ID) Then
                            With ChData.TrackEventsCtrl
                                .BrushArea.StartBeatN = MouseDownBeats
                                .BrushArea.EndBeatN = NewMouseBeats
                            End With
                        Else
                            ' Tracks outside the range lose their brush area, which shrinks the
                            ' brush when the pointer moves back toward the start track.
                            ChData.TrackEventsCtrl.BrushArea.Clear()
                        End If
                        ChData.TrackEventsCtrl.Redraw()
                    Next
                End If

            Case MouseHandlingMode_Enum.SelectionBox
                Me.InvalidateAllEventsView()
                ' Setting Cancel and returning here stops further handling of this move once the
                ' view has been invalidated to redraw the box.
                Cancel = True
                Return


            Case MouseHandlingMode_Enum.MoveEvents, MouseHandlingMode_Enum.ResizeLeft, MouseHandlingMode_Enum.ResizeRight

                Dim PosDif As Double = (e.X - Me.MouseDownX) + ((Me.ViewBeatPos - Me.MouseDownBeatPos) * ViewPixelsPerBeat)
                Dim PosDifY As Integer = (e.Y - Me.MouseDownY)

                'Controllo reale movimento
                If MoveStarted = False Then
                    If Math.Abs(PosDif) > MoveTolerancePixels Or Math.Abs(PosDifY) > MoveTolerancePixels Then
                        MoveStarted = True

                        ' Only a move of whole events can go vertical; the larger axis of the
                        ' first real movement decides. A tie counts as vertical. Resizing is
                        ' always horizontal.
                        If MouseHandlingMode = MouseHandlingMode_Enum.MoveEvents Then
                            If Math.Abs(PosDif) > Math.Abs(PosDifY) Then
                                MoveEventsVertically = False
                            Else
                                MoveEventsVertically = True
                            End If
                        Else
                            MoveEventsVertically = False
                        End If


                        ' Dragging an event that is not selected makes it the only selection. For
                        ' a vertical move, only channels of the VerticalMoveMode kind (audio or
                        ' MIDI) are cleared.
                        If wProject.Util.IsEventSelected(MoveClickedEventID) = False Then

                            For Each Ch In Channels
                                If MoveEventsVertically = True Then

                                    If Ch.IsAudioChannel = True And VerticalMoveMode = WorkMode_Enum.Audio Then
                                        Ch.TrackEventsCtrl.ClearSelection()
                                    ElseIf Ch.IsAudioChannel = False And VerticalMoveMode = WorkMode_Enum.Midi Then
                                        Ch.TrackEventsCtrl.ClearSelection()
                                    End If
                                Else
                                    Ch.TrackEventsCtrl.ClearSelection()
                                End If

                            Next


                            ' The clicked event is marked selected directly on its engine object.
                            ' The channel views are then refreshed from it.
                            Dim EV = wProject.Util.FindEvent(MoveClickedEventID, 0)
                            If TypeOf (EV) Is AudioEngine.WaveEventClass Then
                                CType(EV, AudioEngine.WaveEventClass).Selected = True
                            ElseIf TypeOf (EV) Is AudioEngine.MidiEvent Then
                                CType(EV, AudioEngine.MidiEvent).Selected = True
                            End If

                            UpdateAllChannelsEvents(False)
                        End If

                        Me.Move_CheckKeysTimer.Enabled = True
                        ' The tick is run once right away so the key state applies before the
                        ' timer's first interval.
                        Move_CheckKeysTimer_Tick(Nothing, Nothing)

                        util_SetTracksHighlight(True)

                        ' Automation point zones are computed only for horizontal moves, which
                        ' shift automation along with the events.
                        If MoveEventsVertically = False Then
                            'Calcolo point zone automazione
                            pvUtil_CreateZoneAutoPoints_ForAllChannels()
                        End If


                    End If

                End If

                If MoveEventsVertically = False Then

                    'Normal Move
                    PosDif = PosDif / Me.ViewPixelsPerBeat

                    If Me.AlignXValue <> 0 Then
                        ' Int floors toward negative infinity, so snapping goes to the lower grid
                        ' line. For example, with a grid of 0.25, an offset of 1.6 gives 1.5 and
                        ' an offset of -0.1 gives -0.25.
                        PosDif = Int(PosDif / Me.AlignXValue) * Me.AlignXValue
                    End If

                    If MoveStarted = True Then
                        ' The channel controls are updated only when the snapped offset changes,
                        ' so moves within one grid cell cost nothing.
                        If PosDif <> PrevDifX Then
                            For Each ChData In Channels

                                If ChData.TrackEventsCtrl.AutomationEditable = True And ChData.TrackEventsCtrl.AutomationVisible = True Then
                                    With ChData.TrackEventsCtrl
                                        .AutomationEditor.MoveHorizonal_AddBeats = PosDif
                                    End With
                                End If


                                With ChData.TrackEventsCtrl
                                    ' The same beat offset is applied as a move, a right resize or
                                    ' a left resize, depending on the gesture.
                                    Select Case MouseHandlingMode
                                        Case MouseHandlingMode_Enum.MoveEvents
                                            .MoveHorizonal_AddBeats = PosDif
                                        Case MouseHandlingMode_Enum.ResizeRight
                                            .ResizeRight_AddBeats = PosDif
                                        Case MouseHandlingMode_Enum.ResizeLeft
                                            .ResizeLeft_AddBeats = PosDif
                                    End Select

                                    .UpdateEvents()
                                End With
                            Next
                            PrevDifX = PosDif

                            With GfControlContainer1
                                ' Only the area right of EventsStartX is invalidated; the track
                                ' headers to its left do not change during a horizontal move.
                                .Invalidate(New Rectangle(EventsStartX, 0, .Width, .Height))
                            End With


                        End If
                    End If
                Else
                    'Vertical Move
                    If VerticalMoveMode = WorkMode_Enum.Audio Then
                        'Find last ID
                        Dim LastTrackID As Long = -1
                        ' Only audio channels are hit-tested, so a pointer over a MIDI track
                        ' leaves LastTrackID at -1.
                        For Each ChData In Channels
                            If ChData.IsAudioChannel Then
                                With ChData.TrackEventsCtrl
                                    If .Rect.Contains(.Rect.X, e.Y) Then
                                        LastTrackID = ChData.ID
                                        GoTo HovChFound2
                                    End If
                                End With
                            End If
                        Next
HovChFound2:
                        ' When no audio track is under the pointer, the last vertical offset stays
                        ' as it is.
                        If LastTrackID <> -1 Then
                            TrackDistance = pvGetTrackDistances(MoveStartTrackID, LastTrackID)
                            ' The distance is in input audio track numbers, and events are moved
                            ' again only when it changes.
                            If PrevDifY <> TrackDistance Then
                                pvMoveSelectedEventsVertical(TrackDistance)
                                PrevDifY = TrackDistance
                            End If
                        End If
                    ElseIf VerticalMoveMode = WorkMode_Enum.Midi Then
                        Throw New Exception("TODO: VerticalMoveMode MIDI")
                    End If
                End If

        End Select
    End Sub

    Private Sub pvMoveSelectedEventsVertical(ByVal DifY As Integer)
        'Clear Old ExtraEvents

        For Each Ch In Channels
            If Ch.IsAudioChannel Then
                With CType(Ch.TrackEventsCtrl, GFAudioTrackEventsCtrl)
                    .MoveVertical_ExtraEvents.Clear()
                    .MoveVertical_AddValue = DifY
                End With
            End If
        Next

        For Each InputCh In wProject.AudioChannels
            Dim Evs = InputCh.AudioEngineEvents.GetSelectedEventsIDs
            ' Only input channels that have selected events are placed on a target track.
            If Evs.Count > 0 Then


                Dim CurrAudioTrackNumber As Integer = pvGetAudioTrackNumber(InputCh.ID, True)
                Dim NewAudioTrackNumber As Integer = CurrAudioTrackNumber + DifY
                ' The target is clamped to the existing input tracks. For example, a source at
                ' track number 1 with DifY -3 lands on track 0.
                If NewAudioTrackNumber < 0 Then NewAudioTrackNumber = 0
                If NewAudioTrackNumber >= wProject.TotalAudioInputChannels Then NewAudioTrackNumber = wProject.TotalAudioInputChannels - 1
                Dim NewTrackID As Long = pvGetIDFromAudioTrackNumber(NewAudioTrackNumber)

                Dim TargetCh As ChannelData = GetChannelData(NewTrackID)

                Dim Gf As GFAudioTrackEventsCtrl = TargetCh.TrackEventsCtrl

                With InputCh.AudioEngineEvents
                    For Each ID In Evs
                        Dim Ev As AudioEngine.WaveEventClass = .GetEvent(ID)
                        ' The selected events are added to the target track's control; the source
                        ' channel's engine events are not changed here.
                        Gf.MoveVertical_ExtraEvents.Add(Ev)
                    Next
                End With

            End If
        Next

        ' All channel views are refreshed after the extra event lists are rebuilt.
        UpdateAllChannelsEvents(False)
    End Sub

    ''' <summary>
    ''' Positive when the second channel is lower in display order. Both channels are counted among
    ''' input audio channels only.
    ''' </summary>
    Private Function pvGetTrackDistances(ByVal channelID1 As Long, ByVal channelID2 As Long) As Integer
        ' A channel ID that is not found counts as the last input track, because of how
        ' pvGetAudioTrackNumber falls through.
        Dim TrackN1 As Integer = pvGetAudioTrackNumber(channelID1, True)
        Dim TrackN2 As Integer = pvGetAudioTrackNumber(channelID2, True)

        ' For example, track numbers 2 and 5 give a distance of 3.
        Return TrackN2 - TrackN1
    End Function

    Private Function pvGetAudioTrackNumber(ByVal ChannelID As Long, ByVal OnlyInputChannels As Boolean) As Integer
        ' Returns the zero-based position of the channel among audio channels in display order;
        ' non-audio channels are never counted. For example, with the order MIDI, input A, output
        ' X, input B, B is 1 when only input channels are counted and 2 otherwise.
        Dim TrackNumber As Integer = 0
        For I As Integer = 0 To wProject.ChannelsOrder.Count - 1
            Dim Ch = wProject.Channel(wProject.ChannelsOrder(I))
            If TypeOf (Ch) Is AudioChannel Then
                Dim aCh As AudioChannel = Ch

                If OnlyInputChannels = True Then
                    If aCh.Type = AudioChannel.AudioChannelType.Input Then
                        If aCh.ID = ChannelID Then
                            Return TrackNumber
                        End If
                        TrackNumber += 1
                    End If
                Else
                    If aCh.ID = ChannelID Then
                        Return TrackNumber
                    End If
                    TrackNumber += 1
                End If
            End If
        Next

        ' When the ID is not found, this returns the last counted index, or -1 when no channel was
        ' counted.
        Return TrackNumber - 1
    End Function
    Private Function pvGetIDFromAudioTrackNumber(ByVal TrackNumber As Integer) As Long

        ' This is the reverse of the input-only numbering of pvGetAudioTrackNumber: it counts
        ' input audio channels in display order until the number is reached.
        Dim CurrTrackNumber As Integer = 0
        For I As Integer = 0 To wProject.ChannelsOrder.Count - 1
            Dim Ch = wProject.Channel(wProject.ChannelsOrder(I))
            If TypeOf (Ch) Is AudioChannel Then
                Dim aCh As AudioChannel = Ch
                If aCh.Type = AudioChannel.AudioChannelType.Input Then
                    If CurrTrackNumber = TrackNumber Then
                        Return aCh.ID
                    End If
                    CurrTrackNumber += 1
                End If
            End If
        Next

        ' A number past the last input track gives -1.
        Return -1
    End Function
    Private Sub GfControlContainer1_Preview_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef Cancel As Boolean) Handles GfControlContainer1.Preview_MouseUp
        ' Mouse-up from the container goes to the shared handler, which is also called directly
        ' when a new press cuts off an unfinished gesture.
        EvHandling_MouseUp(sender, e, Cancel)
    End Sub

End Class
