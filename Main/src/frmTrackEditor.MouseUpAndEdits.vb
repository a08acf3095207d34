' Finishes mouse-driven edits in the track editor and holds commands that act on the current
' selection across all channels. On mouse-up, MouseHandlingMode picks which pending drag becomes
' real project edits: an automation point move, a fade drag, a selection box, an event move or
' resize, or a vertical move to another audio track. After that the mode returns to None and the
' preview offsets kept on each track control are zeroed. The paint handler reads the same
' mouse-down and scroll fields to draw the live selection box, and also draws the playback cursor
' line. Most edits follow one order: snapshot the channel or automation into an undo state, wrap
' the changes in LockEventList and UnLockEventList, then push one UndoClass only if it gained a
' state.
Imports AudioEngine
Imports GUIControls

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its Position, in beats, is read by the paint handler to place the cursor line and by the
    ''' fade-by-cursor command.
    ''' </summary>
    Private WithEvents PlaybackCursor As PlaybackCursor


    ''' <summary>
    ''' Commits the drag recorded in MouseHandlingMode, using the offsets gathered while the mouse
    ''' moved (PrevDifX, PrevDifY, MoveAutomation_PrevValue). Cancel is set True only in the
    ''' branches that consumed the release; a click that changed nothing leaves it False.
    ''' </summary>
    Private Sub EvHandling_MouseUp(sender As Object, e As MouseEventArgs, ByRef Cancel As Boolean)

        ' No drag mode was entered on mouse-down, so there is nothing to finish.
        If MouseHandlingMode <> MouseHandlingMode_Enum.None Then

            ' The move timer and track highlighting end before any edit, so both stop even when
            ' the branch below applies nothing.
            Move_CheckKeysTimer.Enabled = False
            util_SetTracksHighlight(False)
            ' Set only when an event move or resize had started; it chooses the sender passed to
            ' UpdateEventsView at the end.
            Dim MoveCommitted As Boolean = False
            Select Case MouseHandlingMode

                Case MouseHandlingMode_Enum.AutomationMovePoints
                    ' Commits only a started move with a value change or a horizontal offset. A
                    ' started move with both at zero still sets Cancel below but records no undo.
                    If MoveStarted = True AndAlso (MoveAutomation_PrevValue <> 0.0# Or PrevDifX <> 0.0#) Then

                        Dim wUndo As New UndoClass
                        wUndo.ChannelID = 0
                        wUndo.UndoType = UndoState.UndoStateTypeENUM.Automation
                        wUndo.Title = "move automation points"

                        For Each chn As ChannelData In Channels
                            ' Clearing MovePointZones sends pvMoveAutomationPoints down its
                            ' MoveSelectedPoints branch, which shifts both time and value. The
                            ' offset becomes beats by dividing by ViewPixelsPerBeat (120 at 40 per
                            ' beat gives 3 beats). The value shift is MoveAutomation_PrevValue
                            ' scaled by MoveAutomation_Factor, and copying is off.
                            chn.TrackEventsCtrl.AutomationEditor.MovePointZones = Nothing
                            pvMoveAutomationPoints(chn, wUndo, PrevDifX / ViewPixelsPerBeat, MoveAutomation_PrevValue * MoveAutomation_Factor, False)

                            ' The automation editor drew these preview offsets during the drag;
                            ' they are zeroed now that the real points have moved.
                            chn.TrackEventsCtrl.AutomationEditor.MoveHorizonal_AddBeats = 0
                            chn.TrackEventsCtrl.AutomationEditor.MoveVertical_CaptionPointID = 0
                            chn.TrackEventsCtrl.AutomationEditor.MoveVertical_DifValue = 0
                        Next
                        ' One undo entry covers all channels and is pushed only if some automation
                        ' actually changed.
                        If wUndo.States.Count > 0 Then
                            Project.Undo.AddUndo(wUndo)
                        End If

                    End If

                    If MoveStarted = True Then Cancel = True

                Case MouseHandlingMode_Enum.SetFadeIn, MouseHandlingMode_Enum.SetFadeOut

                    ' A fade drag with no horizontal offset changes nothing and records nothing.
                    If PrevDifX <> 0.0# Then
                        Dim wUndo As New UndoClass
                        wUndo.ChannelID = 0
                        wUndo.UndoType = UndoState.UndoStateTypeENUM.Events
                        wUndo.Title = "set fade in"
                        If MouseHandlingMode = MouseHandlingMode_Enum.SetFadeOut Then wUndo.Title = "set fade out"


                        For Each chn As ChannelData In Channels

                            Dim Undo_AddedFirstTime As Boolean = False
                            ' Only audio channels are handled; other channels keep their preview
                            ' fields.
                            If chn.IsAudioChannel = False Then Continue For
                            chn.TrackEventsCtrl.FadeIn_AddBeats = 0
                            chn.TrackEventsCtrl.FadeOut_AddBeats = 0

                            For Each Ev As AudioEngine.WaveEventClass In chn.AudioChannel.AudioEngineEvents.EventsList
                                If Ev.Selected = False Then Continue For

                                ' The snapshot and the lock happen once per channel, at its first
                                ' selected event, so one undo state covers every fade changed in
                                ' that channel.
                                If Undo_AddedFirstTime = False Then
                                    Dim wState As New UndoState.EventsCopy
                                    wState.SaveState(wProject, chn.ID)
                                    wUndo.States.Add(wState)
                                    Undo_AddedFirstTime = True

                                    chn.AudioChannel.AudioEngineEvents.LockEventList()
                                End If

                                ' A fade-in grows with a rightward drag. A fade-out shrinks with
                                ' it, because PrevDifX is subtracted: a 2-beat fade-out dragged by
                                ' +0.5 becomes 1.5.
                                If MouseHandlingMode = MouseHandlingMode_Enum.SetFadeIn Then
                                    wProject.Edit.Events.SetFadeIn(Ev.ID, Ev.FadeIN_LengthBeats + PrevDifX, chn.ID)
                                Else
                                    wProject.Edit.Events.SetFadeOut(Ev.ID, Ev.FadeOUT_LengthBeats - PrevDifX, chn.ID)
                                End If
                            Next
                            chn.AudioChannel.AudioEngineEvents.UnLockEventList()

                            ' Each audio channel is rebuilt and repainted, whether or not it had
                            ' selected events.
                            chn.TrackEventsCtrl.UpdateEvents()
                            chn.TrackEventsCtrl.Redraw()
                        Next
                        If wUndo.States.Count > 0 Then
                            wProject.Undo.AddUndo(wUndo)
                        End If
                        Cancel = True
                    End If

                Case MouseHandlingMode_Enum.SelectionBox

                    ' Vertical scroll since mouse-down; taking it off MouseDownY keeps the box
                    ' anchored to the content where the drag began.
                    Dim wAddY As Integer = MouseDownAddY - AddY

                    ' Both X ends become content coordinates by adding the view start in pixels:
                    ' the mouse-down X with the beat position at mouse-down, the current X with
                    ' the beat position now. A box dragged while the view scrolls therefore still
                    ' covers the content it was drawn over.
                    Dim wEventRect As Rectangle = Util_CreateSelectionRect(MouseDownX + (MouseDownBeatPos * ViewPixelsPerBeat),
                                              GfControlContainer1.MouseEventX + (ViewBeatPos * ViewPixelsPerBeat),
                                              MouseDownY - wAddY,
                                              GfControlContainer1.MouseEventY)

                    ' A box with area at or below SelectionBoxMinSize counts as a plain click: the
                    ' selection is unchanged and Cancel stays False.
                    If wEventRect.Width * wEventRect.Height > SelectionBoxMinSize Then
                        ' Shift wins over Ctrl when both are held. With neither, Modifiers keeps
                        ' its default zero value, so SelectEvents gets no modifier.
                        Dim Modifiers As ConsoleModifiers
                        If Util.IsShiftKeyPressed = True Then
                            Modifiers = ConsoleModifiers.Shift
                        ElseIf Util.IsCtrlKeyPressed = True Then
                            Modifiers = ConsoleModifiers.Control
                        End If

                        For Each iChn As ChannelData In Channels
                            iChn.TrackEventsCtrl.SelectEvents(wEventRect, Modifiers, False)
                        Next

                        RaiseEvent Editor_SelectionChanged()
                        Cancel = True
                    End If


                Case MouseHandlingMode_Enum.MoveEvents, MouseHandlingMode_Enum.ResizeLeft, MouseHandlingMode_Enum.ResizeRight

                    ' Copy mode is read from the first track before it is switched off on all
                    ' tracks, so the mode shown during the drag is the one applied.
                    Dim wCopyMode As Boolean = False

                    If MoveStarted = True Then
                        wCopyMode = util_GetFirstTrack_CopyMode()
                        util_SetTracksCopyMode(False, True)
                        MoveCommitted = True
                    End If

                    ' A vertical audio move takes priority over any horizontal offset.
                    ' pvFinishAudioVerticalMove completes it and builds its own undo entry.
                    If MouseHandlingMode = MouseHandlingMode_Enum.MoveEvents And MoveEventsVertically = True And PrevDifY <> 0 Then

                        pvFinishAudioVerticalMove(wCopyMode)
                        Cancel = True

                    ElseIf PrevDifX <> 0.0# Then

                        Dim wUndo As New UndoClass
                        wUndo.ChannelID = 0
                        wUndo.UndoType = UndoState.UndoStateTypeENUM.Events
                        wUndo.Title = "resize event(s)"
                        If MouseHandlingMode = MouseHandlingMode_Enum.MoveEvents Then
                            wUndo.Title = "move event(s)"
                        End If

                        ' IDs from all channels are gathered first. Each channel with a selection
                        ' is snapshotted and locked before any event moves, so its undo state
                        ' holds the contents from before the edit.
                        Dim EvIDs As New List(Of Long)
                        For Each chn As ChannelData In Channels

                            Dim cEvents As iEventsCommonFunctions = wProject.Channel(chn.ID).EventsObj
                            Dim wEvIDs As List(Of Long) = cEvents.GetSelectedEventsIDs
                            If wEvIDs.Count > 0 Then

                                Dim wState As New UndoState.EventsCopy
                                wState.SaveState(wProject, chn.ID)
                                wUndo.States.Add(wState)
                                cEvents.LockEventList()
                                EvIDs.AddRange(wEvIDs)
                            End If

                            ' Selected automation points move with the events by the same
                            ' PrevDifX, with no value change, and are copied when copy mode is on.
                            pvMoveAutomationPoints(chn, wUndo, PrevDifX, 0, wCopyMode)
                        Next

                        ' These calls pass -1 where other calls here pass a channel ID, so the IDs
                        ' gathered above are applied without their channel.
                        For Each EvID As Long In EvIDs

                            Select Case MouseHandlingMode
                                Case MouseHandlingMode_Enum.MoveEvents
                                    If wCopyMode = False Then
                                        wProject.Edit.Events.MoveEvent(EvID, PrevDifX, -1)
                                    Else
                                        wProject.Edit.Events.MoveEventCopy(EvID, PrevDifX, -1)
                                    End If
                                Case MouseHandlingMode_Enum.ResizeLeft
                                    wProject.Edit.Events.ResizeEventLeft(EvID, PrevDifX, -1)
                                Case MouseHandlingMode_Enum.ResizeRight
                                    wProject.Edit.Events.ResizeEventRight(EvID, PrevDifX, -1)
                            End Select
                        Next

                        ' Zeroes every horizontal move and resize preview offset on each track and
                        ' its automation editor after the real edits.
                        For Each chn As ChannelData In Channels
                            CType(wProject.Channel(chn.ID).EventsObj, iEventsCommonFunctions).UnLockEventList()
                            chn.TrackEventsCtrl.AutomationEditor.MoveHorizonal_AddBeats = 0
                            chn.TrackEventsCtrl.MoveHorizonal_AddBeats = 0
                            chn.TrackEventsCtrl.ResizeLeft_AddBeats = 0
                            chn.TrackEventsCtrl.ResizeRight_AddBeats = 0
                        Next
                        ' A move or resize can change the project length, so the change is
                        ' announced only when an undo entry was pushed.
                        If wUndo.States.Count > 0 Then
                            wProject.Undo.AddUndo(wUndo)
                            wProject.RaiseEvent_ProjectLengthChanged(Me)
                        End If

                        Cancel = True
                    End If

            End Select

            ' Whichever branch ran, the drag is now over: the mode goes back to None and the
            ' automation move lists are cleared.
            MouseHandlingMode = MouseHandlingMode_Enum.None

            pvClearAllAutoEditor_MovePointsList()
            ' After a committed move or resize the view update is sent with a new Object as
            ' sender; otherwise the sender is Me.
            If MoveCommitted = True Then
                wProject.Edit.UpdateEventsView(New Object, -1)
            Else
                wProject.Edit.UpdateEventsView(Me, -1)
            End If
            EvHandling_CancelAutoScroll = False

        End If
    End Sub

#Region "Graphic functions"

    ''' <summary>
    ''' Draws overlays after the main paint: the live selection box and the playback cursor line.
    ''' Clipping starts at EventsStartX, so nothing is drawn left of it.
    ''' </summary>
    Private Sub GfControlContainer1_Post_Paint(sender As Object, e As PaintEventArgs) Handles GfControlContainer1.Post_Paint
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.Default
        e.Graphics.SetClip(New Rectangle(EventsStartX, 0, GfControlContainer1.ClientRectangle.Width, GfControlContainer1.ClientRectangle.Height))

        If MouseHandlingMode = MouseHandlingMode_Enum.SelectionBox Then

            ' The outline is drawn in view coordinates, unlike the content coordinates of the
            ' MouseUp hit test. The mouse-down X moves left by the beats scrolled since
            ' mouse-down: scrolling 2 beats at 40 pixels per beat moves the anchor 80 pixels left.
            Dim AddBeatN As Integer = ViewBeatPos - MouseDownBeatPos
            Dim wAddY As Integer = MouseDownAddY - AddY

            Dim wEventRect As Rectangle = Util_CreateSelectionRect(MouseDownX - (AddBeatN * ViewPixelsPerBeat),
                                          GfControlContainer1.MouseEventX,
                                          MouseDownY - wAddY,
                                          GfControlContainer1.MouseEventY)
            e.Graphics.DrawRectangle(Pens.Black, wEventRect)
        End If


        ' Clears any transform left on the Graphics, so the cursor is placed in plain control
        ' pixels.
        e.Graphics.ResetTransform()

        ' Cursor position in beats from the first visible beat. A negative value means the cursor
        ' lies left of the view and is not drawn.
        Dim CursorViewPos As Double = PlaybackCursor.Position - ViewBeatPos
        If CursorViewPos >= 0.0# Then
            ' Example: a cursor at beat 10.5 with the view at beat 8, 40 pixels per beat and
            ' EventsStartX 200 gives X = 2.5 × 40 + 200 = 300.
            Dim CursorX As Integer = CInt((CursorViewPos * ViewPixelsPerBeat) + EventsStartX)
            If CursorX < GfControlContainer1.Width Then
                ' The line stops at the bottom of the last track, not at the control's full
                ' height.
                Dim wR As Rectangle = util_GetLastChannelRect()
                e.Graphics.DrawLine(CursorPen, CursorX, 0, CursorX, wR.Bottom)
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Applies a pending automation-point move on one channel and adds one undo state per changed
    ''' automation to the caller's wUndo; the caller pushes it. Only tracks whose automation is both
    ''' editable and visible are touched.
    ''' </summary>
    Private Sub pvMoveAutomationPoints(ByVal chn As ChannelData, wUndo As UndoClass, ByVal AddBeatN As Double, ByVal AddValue As Double, ByVal DoCopy As Boolean)
        If chn.TrackEventsCtrl.AutomationEditable = True And chn.TrackEventsCtrl.AutomationVisible Then
            For Each cAuto As AutomationClass In chn.TrackEventsCtrl.Automation
                If wProject.Edit.Automation.AutomationHasSelectedPoints(cAuto) = True Then
                    Dim CAuto2 As AudioEngine.iEventsCommonFunctions = cAuto
                    ' The snapshot is taken before locking and moving, so it records the points as
                    ' they were.
                    Dim wUndoState As New UndoState.AutomationEvents : wUndoState.AutomationID = cAuto.ID : wUndoState.SaveState(wProject, chn.ID)
                    CAuto2.LockEventList()
                    Dim ActionDone As Boolean = False
                    ' With MovePointZones set, the audio-clip variant runs: it takes the zones and
                    ' DoCopy but no value shift. Otherwise the points shift in both time and
                    ' value, and DoCopy is not used.
                    If chn.TrackEventsCtrl.AutomationEditor.MovePointZones IsNot Nothing Then
                        ActionDone = wProject.Edit.Automation.MoveSelectedPointsAudioClip(cAuto, AddBeatN, DoCopy, chn.TrackEventsCtrl.AutomationEditor.MovePointZones)
                    Else
                        ActionDone = wProject.Edit.Automation.MoveSelectedPoints(cAuto, AddBeatN, AddValue)
                    End If
                    ' The snapshot joins the undo only when the edit reports a change.
                    If ActionDone = True Then wUndo.States.Add(wUndoState)
                    CAuto2.UnLockEventList()
                End If
            Next
            ' Preview offsets are reset and the track redrawn even when no automation had selected
            ' points.
            chn.TrackEventsCtrl.AutomationEditor.MoveVertical_DifValue = 0
            chn.TrackEventsCtrl.AutomationEditor.MoveHorizonal_AddBeats = 0
            chn.TrackEventsCtrl.Redraw()
        End If
    End Sub


    ''' <summary>
    ''' Returns the track-control rectangle of the last channel in ChannelsOrder, which sets where
    ''' the cursor line ends. With no channels, or no ChannelData for that ID, it returns a 100-by-2
    ''' rectangle at the origin instead, so the line is 2 pixels tall.
    ''' </summary>
    Private Function util_GetLastChannelRect() As Rectangle
        If wProject.ChannelsOrder.Count > 0 Then
            Dim LastChnID As Long = wProject.ChannelsOrder.Last
            Dim LastChn As ChannelData = GetChannelData(LastChnID)
            If LastChn Is Nothing Then
                Return New Rectangle(0, 0, 100, 2)
            Else
                Return LastChn.TrackEventsCtrl.Rect
            End If
        Else
            Return New Rectangle(0, 0, 100, 2)
        End If
    End Function

    ''' <summary>
    ''' Completes a drag that moved selected audio events to other tracks. For each audio channel,
    ''' the selected originals are removed unless copying. The events gathered in the track
    ''' control's MoveVertical_ExtraEvents during the drag are then added, all under one undo entry.
    ''' </summary>
    Private Sub pvFinishAudioVerticalMove(ByVal DoCopy As Boolean)
        Dim wUndo As New UndoClass
        wUndo.ChannelID = 0
        wUndo.UndoType = UndoState.UndoStateTypeENUM.Events
        wUndo.Title = "move event(s)"

        For Each chn As ChannelData In Channels
            If chn.IsAudioChannel = False Then Continue For
            Dim wAudioChannel As AudioChannel = wProject.AudioChannel(chn.ID)
            Dim UndoAdded As Boolean = False
            Dim wUndoState As New UndoState.EventsCopy
            ' Each audio channel is snapshotted, but its state joins the undo only if something
            ' was removed or added there.
            wUndoState.SaveState(wProject, chn.ID)
            wAudioChannel.AudioEngineEvents.LockEventList()

' Removing an event changes the list being enumerated, so after each removal the scan jumps back
' here and starts again. It ends when a full pass finds no selected event.
Finder:
            If DoCopy = False Then
                For Each Ev As WaveEventClass In wAudioChannel.AudioEngineEvents.EventsList
                    If Ev.Selected Then
                        wProject.Edit.Events.RemoveEvent(Ev.ID, chn.ID)
                        UndoAdded = True
                        GoTo Finder
                    End If
                Next
            End If

            Dim trkCTRL As GFAudioTrackEventsCtrl = chn.TrackEventsCtrl
            For Each Ev As WaveEventClass In trkCTRL.MoveVertical_ExtraEvents
                If DoCopy = True Then
                    ' In copy mode, events this channel already holds by ID are skipped. The
                    ' others are cloned under a fresh ID from Project.IDCounter, so the copies do
                    ' not share IDs with their sources.
                    If wAudioChannel.AudioEngineEvents.GetEvent(Ev.ID) Then Continue For
                    Ev = Ev.Clone
                    Ev.ID = Project.IDCounter
                End If
                ' In move mode the dragged event objects are added as they are, keeping their IDs.
                wProject.Edit.Events.AddAudioEvent_Direct(chn.ID, Ev)
                UndoAdded = True
            Next
            wAudioChannel.AudioEngineEvents.UnLockEventList()

            If UndoAdded Then
                wUndo.States.Add(wUndoState)
            End If

            ' Clears the drag preview for this track, so the next vertical drag starts empty.
            trkCTRL.MoveVertical_ExtraEvents.Clear()
            trkCTRL.MoveVertical_AddValue = 0
        Next
        If wUndo.States.Count > 0 Then
            wProject.Undo.AddUndo(wUndo)
        End If
    End Sub

    ''' <summary>
    ''' Orders each coordinate pair so width and height are never negative: x1 50, x2 10, y1 30, y2
    ''' 5 gives Rectangle(10, 5, 40, 25).
    ''' </summary>
    Private Function Util_CreateSelectionRect(ByVal x1 As Integer, ByVal x2 As Integer, ByVal y1 As Integer, ByVal y2 As Integer) As Rectangle
        If x1 > x2 Then Util.Swap(x1, x2)
        If y1 > y2 Then Util.Swap(y1, y2)
        Return New Rectangle(x1, y1, x2 - x1, y2 - y1)
    End Function


    ''' <summary>
    ''' With JustRedraw True each channel is only repainted; with False UpdateChannelEvents runs for
    ''' each.
    ''' </summary>
    Public Sub UpdateAllChannelsEvents(ByVal JustRedraw As Boolean)
        For Each chn As ChannelData In Channels
            If JustRedraw Then
                RedrawChannelEvents(chn.ID)
            Else
                UpdateChannelEvents(chn.ID)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Removes selected points from each visible automation on each editable track. With CreateUndo
    ''' True it builds and pushes its own undo entry. With False it only adds states to UndoObj, so
    ''' the caller must supply that object and push it, as DeleteSelectedEvents does.
    ''' </summary>
    Private Sub pvDeleteSelectedAutomationPoints(ByVal CreateUndo As Boolean, ByVal UpdateView As Boolean, ByVal UndoObj As UndoClass)
        Dim wUndo As UndoClass
        If CreateUndo = True Then
            wUndo = New UndoClass
            wUndo.ChannelID = 0
            wUndo.UndoType = UndoState.UndoStateTypeENUM.Automation
            wUndo.Title = "delete automation point(s)"
        Else
            wUndo = UndoObj
        End If

        For Each chn As ChannelData In Channels
            If chn.TrackEventsCtrl.AutomationEditable = True Then
                For Each cAuto As AutomationClass In chn.TrackEventsCtrl.Automation
                    If cAuto.Visible = True AndAlso
                       wProject.Edit.Automation.AutomationHasSelectedPoints(cAuto) = True Then
                        Dim wUndoState As New UndoState.AutomationEvents
                        wUndoState.AutomationID = cAuto.ID
                        wUndoState.SaveState(wProject, chn.ID)
                        cAuto.LockEventList()

                        ' The snapshot is kept, and the track redrawn when UpdateView is set, only
                        ' if points were actually removed.
                        If wProject.Edit.Automation.RemoveSelectedPoints(cAuto) = True Then
                            wUndo.States.Add(wUndoState)
                            If UpdateView Then chn.TrackEventsCtrl.Redraw()
                        End If

                        cAuto.UnLockEventList()
                    End If
                Next
            End If
        Next
        If CreateUndo Then
            If wUndo.States.Count > 0 Then
                wProject.Undo.AddUndo(wUndo)
            End If
        End If
    End Sub


    ''' <summary>
    ''' In Standard mode it deletes the selected events and selected automation points. In any other
    ''' mode it deletes everything inside each track's BrushArea beat range, events and visible
    ''' automation alike. A workMode of -1 means the current wMode, and all changes across channels
    ''' share one undo entry.
    ''' </summary>
    Public Sub DeleteSelectedEvents(Optional workMode As Integer = -1)
        If workMode = -1 Then workMode = wMode


        Dim EvIDs As New List(Of Long)

        Dim wUndo As New UndoClass
        wUndo.ChannelID = 0
        wUndo.UndoType = UndoState.UndoStateTypeENUM.Events
        wUndo.Title = "delete event(s)"

        If workMode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Standard Then ' Events
            ' Automation points are deleted into this same undo entry, so one undo step restores
            ' both points and events.
            pvDeleteSelectedAutomationPoints(False, True, wUndo)
        End If


        For Each chn As ChannelData In Channels
            Dim wChannelEvents As iEventsCommonFunctions = wProject.Channel(chn.ID).EventsObj


            If workMode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Standard Then
                Dim EvIDs2 As List(Of Long) = wChannelEvents.GetSelectedEventsIDs
                ' Tracks whose events are not editable are skipped even when they have a
                ' selection.
                If EvIDs2.Count > 0 And chn.TrackEventsCtrl.EventsEditable = True Then
                    Dim wUndoState As New UndoState.EventsCopy
                    wUndoState.SaveState(wProject, chn.ID)
                    wUndo.States.Add(wUndoState)

                    wChannelEvents.LockEventList()
                    For Each EvID As Long In EvIDs2
                        wProject.Edit.Events.RemoveEvent(EvID, chn.ID)
                    Next
                    wChannelEvents.UnLockEventList()

                    ' The view is refreshed after each channel that lost events, with a new Object
                    ' as sender.
                    wProject.Edit.UpdateEventsView(New Object, -1)
                End If

            Else

                ' Only tracks with a non-empty brush range take part in brush deletion.
                If chn.TrackEventsCtrl.BrushArea.Empty = False Then
                    Dim EventsRemoved As Boolean

                    If chn.TrackEventsCtrl.EventsEditable = True Then
                        Dim wUndoState As New UndoState.EventsCopy
                        wUndoState.SaveState(wProject, chn.ID)
                        wChannelEvents.LockEventList()
                        ' Reports whether anything lay between StartBeatN and EndBeatN; the
                        ' snapshot joins the undo only then.
                        EventsRemoved = wProject.Edit.Events.Brush_RemoveEvents(chn.ID, chn.TrackEventsCtrl.BrushArea.StartBeatN, chn.TrackEventsCtrl.BrushArea.EndBeatN)
                        wChannelEvents.UnLockEventList()

                        If EventsRemoved Then
                            wUndo.States.Add(wUndoState)
                            wProject.Edit.UpdateEventsView(New Object, -1)
                        End If
                    End If



                    'AUTOS
                    If chn.TrackEventsCtrl.AutomationEditable = True Then
                        Dim AutoUpdated As Boolean = False
                        For Each cAuto As AutomationClass In chn.TrackEventsCtrl.Automation
                            ' Hidden automations keep their points even inside the brush range.
                            If cAuto.Visible = False Then Continue For
                            Dim wUndoState As New UndoState.AutomationEvents
                            wUndoState.AutomationID = cAuto.ID
                            wUndoState.SaveState(wProject, chn.ID)

                            cAuto.LockEventList()
                            Dim AutoWasUpdated As Boolean = wProject.Edit.Automation.Brush_RemoveEvents(cAuto, chn.TrackEventsCtrl.BrushArea.StartBeatN, chn.TrackEventsCtrl.BrushArea.EndBeatN)
                            cAuto.UnLockEventList()

                            If AutoWasUpdated = True Then
                                AutoUpdated = True
                                wUndo.States.Add(wUndoState)
                            End If
                        Next
                        ' The track is redrawn once, after all its automations are handled, and
                        ' only if one changed.
                        If AutoUpdated = True Then
                            chn.TrackEventsCtrl.Redraw()
                        End If
                    End If
                End If

            End If
        Next


        If wUndo.States.Count > 0 Then
            wProject.Undo.AddUndo(wUndo)
        End If
    End Sub


    ''' <summary>
    ''' Sets the fade-in or fade-out of each selected audio event so it reaches the playback cursor.
    ''' A channel's snapshot joins the undo at the first event whose edit reports success. The
    ''' channel view is refreshed whenever it had a selection, changed or not.
    ''' </summary>
    Private Sub pvSetSelectedEventsFadeByCursor(ByVal FadeIn As Boolean)
        Dim EvIDs As New List(Of Long)
        Dim wUndo As New UndoClass
        wUndo.ChannelID = 0
        wUndo.UndoType = UndoState.UndoStateTypeENUM.Events
        wUndo.Title = "set fade in"
        If Not FadeIn Then wUndo.Title = "set fade out"

        For Each chn As ChannelData In Channels

            If chn.IsAudioChannel = True Then

                Dim wChn As AudioChannel = chn.AudioChannel
                Dim wEvIDs As List(Of Long) = wChn.AudioEngineEvents.GetSelectedEventsIDs
                Dim UndoRegistered As Boolean = False

                If wEvIDs.Count > 0 Then

                    Dim wUndoState As New UndoState.EventsCopy
                    wUndoState.SaveState(wProject, chn.ID)

                    wChn.AudioEngineEvents.LockEventList()

                    For Each EvID As Long In wEvIDs
                        Dim wRes As Boolean = False
                        If FadeIn Then
                            ' The cursor position is passed in beats; the edit returns False when
                            ' it changes nothing.
                            wRes = wProject.Edit.Events.SetFadeIn_ByCursorPos(EvID, PlaybackCursor.Position, chn.ID)
                        Else
                            wRes = wProject.Edit.Events.SetFadeOut_ByCursorPos(EvID, PlaybackCursor.Position, chn.ID)
                        End If
                        If wRes = True AndAlso UndoRegistered = False Then
                            UndoRegistered = True
                            wUndo.States.Add(wUndoState)
                        End If

                    Next

                    wChn.AudioEngineEvents.UnLockEventList()

                    UpdateChannelEvents(chn.ID)
                End If
            End If

        Next
        If wUndo.States.Count > 0 Then
            wProject.Undo.AddUndo(wUndo)
        End If
    End Sub


    ''' <summary>
    ''' Sets every selected audio event to the same Gain. SetEventGain's outcome is not checked
    ''' here, so each channel with a selection adds its snapshot at its first event.
    ''' </summary>
    Private Sub pvSetSelectedEventsGain(ByVal Gain As Double)
        Dim EvIDs As New List(Of Long)
        Dim wUndo As New UndoClass
        wUndo.ChannelID = 0
        wUndo.UndoType = UndoState.UndoStateTypeENUM.Events
        wUndo.Title = "set event(s) gain"

        For Each chn As ChannelData In Channels

            If chn.IsAudioChannel = True Then

                Dim wChn As AudioChannel = chn.AudioChannel
                Dim wEvIDs As List(Of Long) = wChn.AudioEngineEvents.GetSelectedEventsIDs
                Dim UndoRegistered As Boolean = False

                If wEvIDs.Count > 0 Then

                    Dim wUndoState As New UndoState.EventsCopy
                    wUndoState.SaveState(wProject, chn.ID)

                    wChn.AudioEngineEvents.LockEventList()

                    For Each EvID As Long In wEvIDs

                        wProject.Edit.Events.SetEventGain(EvID, Gain, chn.ID)
                        If UndoRegistered = False Then
                            UndoRegistered = True
                            wUndo.States.Add(wUndoState)
                        End If

                    Next

                    wChn.AudioEngineEvents.UnLockEventList()

                    UpdateChannelEvents(chn.ID)
                End If
            End If

        Next
        If wUndo.States.Count > 0 Then
            wProject.Undo.AddUndo(wUndo)
        End If
    End Sub

    ''' <summary>
    ''' Clears a fade by setting its length to 0. As with gain, each channel with a selection adds
    ''' its snapshot at its first event, whether or not a fade existed.
    ''' </summary>
    Private Sub pvClearSelectedEventsFade(ByVal FadeIn As Boolean)
        Dim EvIDs As New List(Of Long)
        Dim wUndo As New UndoClass
        wUndo.ChannelID = 0
        wUndo.UndoType = UndoState.UndoStateTypeENUM.Events
        wUndo.Title = "clear fade in"
        If Not FadeIn Then wUndo.Title = "clear fade out"

        For Each chn As ChannelData In Channels

            If chn.IsAudioChannel = True Then

                Dim wChn As AudioChannel = chn.AudioChannel
                Dim wEvIDs As List(Of Long) = wChn.AudioEngineEvents.GetSelectedEventsIDs
                Dim UndoRegistered As Boolean = False

                If wEvIDs.Count > 0 Then

                    Dim wUndoState As New UndoState.EventsCopy
                    wUndoState.SaveState(wProject, chn.ID)

                    wChn.AudioEngineEvents.LockEventList()

                    For Each EvID As Long In wEvIDs
                        Dim wRes As Boolean = False
                        If FadeIn Then
                            wProject.Edit.Events.SetFadeIn(EvID, 0, chn.ID)
                        Else
                            wProject.Edit.Events.SetFadeOut(EvID, 0, chn.ID)
                        End If

                        If UndoRegistered = False Then
                            UndoRegistered = True
                            wUndo.States.Add(wUndoState)
                        End If
                    Next

                    wChn.AudioEngineEvents.UnLockEventList()

                    ' Refreshes the channel's events so the cleared fades show at once.
                    UpdateChannelEvents(chn.ID)
                End If
            End If

        Next
        If wUndo.States.Count > 0 Then
            wProject.Undo.AddUndo(wUndo)
        End If
    End Sub

End Class
