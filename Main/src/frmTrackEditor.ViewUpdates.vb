' Keeps the track editor view in step with the project and with user input. It handles project
' notifications by invalidating, rebuilding or removing the per-channel controls held in Channels.
' It scrolls and zooms the view, handles keyboard shortcuts and edit-mode buttons, adds dropped
' audio files to channels, and builds the context menus. Several fields are shared between
' handlers: DragEnter clears pvDragDropChannelID, DragOver sets it and DragDrop reads it. The
' timer tick handles a command string left in frmThreadTimer.Tag, and the context menus leave
' their result in GlobalContextMenu_ClickedItem.
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.IO
Imports AudioEngine
Imports Main
Imports GUIControls
Imports Main.GlobalModule

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form

    'general-purpose

    'controls

    'project

    'thread-safe timer

    'context menus

    Private Sub util_SetTrackSize(ByVal wID As Long, ByVal NewSize As GFTrackEditSettingsCtrl.NewSizeEnum)
        ' Looks up the preset height for the chosen size on the channel's controller and applies
        ' it to the project channel. Audio and MIDI channels keep separate preset tables and
        ' separate project collections, so the branch decides both. A NewSize outside the four
        ' cases leaves the height unchanged.
        Dim chnData As ChannelData = GetChannelData(wID)
        If chnData.IsAudioChannel = True Then 'Audio
            Select Case NewSize
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Small
                    wProject.AudioChannel(wID).SetHeight(chnData.AudioController.HeightSmall)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Medium
                    wProject.AudioChannel(wID).SetHeight(chnData.AudioController.HeightMedium)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Large
                    wProject.AudioChannel(wID).SetHeight(chnData.AudioController.HeightLarge)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Huge
                    wProject.AudioChannel(wID).SetHeight(chnData.AudioController.HeightHuge)
            End Select
        Else 'MIDI
            Select Case NewSize
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Small
                    wProject.MidiChannel(wID).SetHeight(chnData.MidiController.HeightSmall)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Medium
                    wProject.MidiChannel(wID).SetHeight(chnData.MidiController.HeightMedium)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Large
                    wProject.MidiChannel(wID).SetHeight(chnData.MidiController.HeightLarge)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Huge
                    wProject.MidiChannel(wID).SetHeight(chnData.MidiController.HeightHuge)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Stores the new mode on the project channel first, then turns it into the two editability
    ''' flags of the channel's events control.
    ''' </summary>
    Private Sub evChangeEditMode(ByVal Sender As GUIControls.GFTrackEditSettingsCtrl, ByVal NewMode As GFTrackEditSettingsCtrl.EditModeENUM)
        'Sub is called when the user changes editmode in the TrackControl
        Dim chn As iChannelCommonProperties = wProject.Channel(Sender.ChannelID)
        chn.EditMode = NewMode

        'arrange activity for TrackEventsCtrl
        Dim chnData As ChannelData = GetChannelData(Sender.ChannelID)
        With chnData.TrackEventsCtrl
            ' Auto allows only automation edits, Events allows only event edits, All allows both
            ' and Locked allows neither.
            Select Case NewMode
                Case GUIControls.GFTrackEditSettingsCtrl.EditModeENUM.Auto
                    .AutomationEditable = True
                    .EventsEditable = False
                Case GUIControls.GFTrackEditSettingsCtrl.EditModeENUM.Events
                    .AutomationEditable = False
                    .EventsEditable = True
                Case GUIControls.GFTrackEditSettingsCtrl.EditModeENUM.All
                    .AutomationEditable = True
                    .EventsEditable = True
                Case GUIControls.GFTrackEditSettingsCtrl.EditModeENUM.Locked
                    .AutomationEditable = False
                    .EventsEditable = False
            End Select
        End With
    End Sub

#Region "interpret project events"
    'events

    'draging mouse

    'repaint of events is needed
    'when one of the channels has dimension changed (notification), addeded, removed, preview has changed and in other cases.
    '   channelID -> if it's -1 is repainted all channels
    Private Sub wProject_RedrawEventsCtrl(ByVal Sender As Object, ByVal ChannelID As Long) Handles wProject.RedrawEventsCtrl
        ' Invalidates only the rectangle of each matching events control inside the container, so
        ' painting is deferred to the container's next paint. A ChannelID of -1 matches every
        ' channel.
        Dim tmp As ChannelData
        For Each tmp In Channels
            If ChannelID = -1 OrElse ChannelID = tmp.ID Then
                GfControlContainer1.Invalidate(tmp.TrackEventsCtrl.Rect)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Delegate with the same signature as the handler below, so Invoke can call that handler again
    ''' on the form's thread.
    ''' </summary>
    Private Delegate Sub wProject_RedrawTrackController_Delegate(ByVal Sender As Object, ByVal ChannelID As Long)
    Private Sub wProject_RedrawTrackController(ByVal Sender As Object, ByVal ChannelID As Long) Handles wProject.RedrawTrackController
        ' The project may raise this event from another thread. Invoke runs this same method on
        ' the UI thread with the same arguments and blocks the caller until it finishes.
        If Me.InvokeRequired = True Then
            Me.Invoke(New wProject_RedrawTrackController_Delegate(AddressOf wProject_RedrawTrackController), New Object() {Sender, ChannelID})
        Else
            Dim chn As iChannelCommonProperties = wProject.Channel(ChannelID)
            With GetChannelData(ChannelID)
                .Controller.Redraw() 'update channel's name
                ' The selection state is copied from the project channel before the redraw, so the
                ' settings control is drawn with the current highlight.
                .TrackSettingsCtrl.Selected = chn.Selected
                .TrackSettingsCtrl.Redraw()
            End With
        End If
    End Sub

    Private Sub Project_UpdateEventsView(ByVal Sender As Object, ByVal ChannelID As Long) Handles wProject.UpdateEventsView
        ' When someone else raised the event, the events controls have not rebuilt their layout
        ' yet, so this branch calls UpdateEvents and then invalidates. When the form itself raised
        ' it, only a repaint is needed: the whole area from EventsStartX for -1, or one channel's
        ' rectangle otherwise.
        If Sender IsNot Me Then
            'if the calling function doesn't include the update of events GUI, then do it here
            Dim tmp As ChannelData
            For Each tmp In Channels
                If ChannelID = -1 OrElse ChannelID = tmp.ID Then
                    tmp.TrackEventsCtrl.UpdateEvents()

                    'redraw
                    Me.GfControlContainer1.Invalidate(tmp.TrackEventsCtrl.Rect)
                End If
            Next
        ElseIf ChannelID = -1 Then
            'redraw events panel
            GfControlContainer1.Invalidate(New Rectangle(EventsStartX, _
                0, _
                GfControlContainer1.Width, _
                GfControlContainer1.Height))
        Else
            'it's already done
            Dim chnData As ChannelData = GetChannelData(ChannelID)
            GfControlContainer1.Invalidate(chnData.TrackEventsCtrl.Rect)
        End If
    End Sub

#End Region

    Private Sub UpdateBeatPos()
        ' The ruler is refreshed synchronously. Each events control then receives the form's
        ' ViewBeatPos and rebuilds its layout, and everything right of EventsStartX is invalidated
        ' in one call.
        RulerPanel.Refresh()
        Dim chnData As ChannelData
        For Each chnData In Channels
            chnData.TrackEventsCtrl.ViewBeatPos = ViewBeatPos
            chnData.TrackEventsCtrl.UpdateEvents()
        Next
        With GfControlContainer1
            .Invalidate(New Rectangle(EventsStartX, _
                0, _
                .Width, _
                .Height))
        End With
        'update the video
        If Me.Project.Video.HasVideoFile = True Then Me.PanelVideo.Invalidate()
    End Sub
    Private Sub HScrollBar1_Scroll(sender As System.Object, e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar1.Scroll
        ' The scrollbar value is used directly as the first visible beat, so one scrollbar unit
        ' equals one beat.
        ViewBeatPos = Me.HScrollBar1.Value
        UpdateBeatPos()
    End Sub
    Private Sub HScrollBar1_ValueChanged(sender As System.Object, e As System.EventArgs) Handles HScrollBar1.ValueChanged
        ' Value changes made in code, such as the one in the timer tick, take the same path as
        ' user scrolling. The Scroll handler reads neither argument, so passing Nothing works.
        HScrollBar1_Scroll(Nothing, Nothing)

    End Sub

    'the following try to sync "DeleteSelectedEvents". Otherwise will be executed multiple times and if the user makes multiple undo can explodes.
    'it happens because this event can't hendle the "e.Handled=true" (maybe a bug of the framework)
    Public Sub frmTrackEditor_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' This Static flag keeps its value between calls. While a key is being handled, a
        ' re-entrant KeyDown is ignored, which stops actions such as deletion from running more
        ' than once.
        Static KeyDownExecuting As Boolean = False

        If KeyDownExecuting = False Then
            KeyDownExecuting = True
            Select Case e.KeyCode
                Case Keys.Delete
                    DeleteSelectedEvents(-1)
                    e.Handled = True
                Case Keys.S
                    Me.pvSplitSelectedEvents()
                    e.Handled = True
                Case Keys.Space
                    ' Space, R and Return call the main form's transport button handlers, passing
                    ' this form as the sender.
                    frmMainObj.btnStart_Click(Me, Nothing)
                    e.Handled = True
                Case Keys.R
                    frmMainObj.btnRecord_ButtonClick(Me, Nothing)
                    e.Handled = True
                Case Keys.Return
                    frmMainObj.btnRewind_Click(Me, Nothing)
                    e.Handled = True
                Case Keys.Escape
                    ' During a selection-box drag, Escape cancels the box and repaints the
                    ' container to erase it. When no mouse action is in progress, it clears the
                    ' selection through the main form's Select None handler. In other mouse modes
                    ' it does nothing, and it never sets e.Handled.
                    If MouseHandlingMode = Main.frmTrackEditor.MouseHandlingMode_Enum.SelectionBox Then
                        'annulla il rettangolo di selezione
                        MouseHandlingMode = Main.frmTrackEditor.MouseHandlingMode_Enum.None
                        GfControlContainer1.Invalidate()
                    ElseIf MouseHandlingMode = Main.frmTrackEditor.MouseHandlingMode_Enum.None Then
                        'deseleziona tutto
                        frmMainObj.mnuSelectNone_Click(Me, Nothing)
                    End If
            End Select
            KeyDownExecuting = False
        End If
    End Sub

    Private Sub GfControlContainer1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GfControlContainer1.DragDrop
        'If the user is dropping a sound file on the AudioChannel
        If e.Data.GetDataPresent(DataFormats.FileDrop) = True Then
            ' Drops are refused with a beep while recording. Playback, if running, is stopped
            ' before the event list is edited.
            If wProject.IsRecording = True Then
                Beep()
                Exit Sub
            End If
            If wProject.IsPlayingOrRecording = True Then wProject.StopPlayback(False)

            'dimmi in quale punto del controllo sono atterrato
            Dim pP As Point = Me.PointToClient(New Point(e.X, e.Y))
            ' Converts the drop point to an offset from the left edge of the events area, which is
            ' where the beat axis starts.
            Dim x As Integer = pP.X - (GfControlContainer1.Left + EventsStartX)

            'dimmi in che beat position sono atterrato
            Dim dropBeatPos As Double 'dove verranno aggiunti gli eventi

            'prendi la lista dei files trascinati
            Dim ss() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
            Dim endIndex As Integer = ss.Length - 1
            ' Only indices 0 to 9 are processed, so at most the first ten dropped files are added.
            If endIndex > 9 Then endIndex = 9 'non ti permetto più di 10 files in una sola volta

            'prepara l'undo
            Dim a As AudioChannel = wProject.AudioChannel(pvDragDropChannelID)
            Dim Undo As New UndoClass
            Dim eventsLocked As Boolean = False 'serve per sapere: inizio il lock events o no
            Undo.ChannelID = pvDragDropChannelID
            Undo.UndoType = UndoState.UndoStateTypeENUM.Events
            Undo.Title = "add event(s)"

            'aggiungi gli eventi audio
            dropBeatPos = ViewBeatPos + (x / ViewPixelsPerBeat)
            If AlignXValue <> 0 Then
                dropBeatPos = Int(dropBeatPos / AlignXValue) * AlignXValue
            End If
            For i As Integer = 0 To endIndex
                'get AudioFile info
                Dim finfo As New AudioFileInfo(ss(i))
                If finfo.Valid = True Then
                    'add undo state
                    If eventsLocked = False Then
                        Dim undoState As New UndoState.EventsCopy
                        undoState.SaveState(wProject, pvDragDropChannelID)
                        Undo.States.Add(undoState)
                        'lock event list
                        eventsLocked = True
                        a.AudioEngineEvents.LockEventList()
                    End If
                    'add event
                    Dim evnt As WaveEventClass = wProject.Edit.Events.AddAudioEvent(pvDragDropChannelID, dropBeatPos, finfo, True)
                    evnt.Title = Path.GetFileNameWithoutExtension(ss(i))

                    ' The next file starts at the end beat of the event just added, so the files
                    ' are laid out back to back. Example: a file starting at beat 10 and lasting 4
                    ' beats places the next one at 14.
                    dropBeatPos = evnt.GetEndBeatN(wProject.AudioEngine.MidiClock, 0)
                Else
                    ' Invalid files are reported one by one and skipped, and the remaining files
                    ' are still added.
                    MsgBox(finfo.ErrorString, MsgBoxStyle.Critical, "Error loading file")
                End If
            Next

            'unlock event list
            a.AudioEngineEvents.UnLockEventList()

            ' Only when at least one file was added is the undo registered, the channel's events
            ' rebuilt and the project length change announced.
            If Undo.States.Count > 0 Then
                wProject.Undo.AddUndo(Undo)
                UpdateChannelEvents(pvDragDropChannelID)

                wProject.RaiseEvent_ProjectLengthChanged(Me)
            End If
        End If
    End Sub

    Private Sub GfControlContainer1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GfControlContainer1.DragEnter
        ' Clears the target at the start of each drag, so a channel chosen during an earlier drag
        ' cannot receive this drop before DragOver picks one.
        pvDragDropChannelID = -1
    End Sub

    Private Sub GfControlContainer1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GfControlContainer1.DragOver
        'If the user is dropping a sound file on the AudioChannel
        If e.Data.GetDataPresent(DataFormats.FileDrop) = True Then
            'dimmi se sono dentro il controllo
            Dim pP As Point, y As Integer, x As Integer
            pP = Me.PointToClient(New Point(e.X, e.Y))
            ' The cursor is converted to form client coordinates and Y is shifted by the panel's
            ' top. These coordinates are then compared with the events-control rectangles.
            y = pP.Y - Me.PanelContainer.Top
            x = pP.X 'dove è il cursore del mouse?

            'cerca tra tutti i childrens dove verrà atterrato
            Dim chnData As ChannelData
            For Each chnData In Channels
                ' The first audio channel of Input type whose events rectangle holds the cursor
                ' accepts a copy and becomes the drop target. MIDI and other audio channels are
                ' never targets.
                If chnData.IsAudioChannel = True AndAlso _
                        chnData.AudioChannel.Type = AudioChannel.AudioChannelType.Input AndAlso _
                        chnData.TrackEventsCtrl.Rect.Contains(x, y) = True Then
                    e.Effect = DragDropEffects.Copy
                    pvDragDropChannelID = chnData.ID
                    Exit Sub
                End If
            Next
        End If
        ' Reached when the data is not a file list or no channel is under the cursor, so the drop
        ' is refused and no target is kept.
        pvDragDropChannelID = -1
        e.Effect = DragDropEffects.None
    End Sub

#Region "User Interface Updater"
    Private Sub frmThreadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmThreadTimer.Tick
        ' The command in Tag is read and then cleared inside frmThreadTimer_Lock. Each command is
        ' handled once, and unrecognised command names are discarded.
        SyncLock frmThreadTimer_Lock
            If frmThreadTimer.Tag IsNot Nothing Then
                ' The Tag holds a command name and an argument separated by "/". For
                ' ChangeHScrollValue the argument is the new integer position.
                Dim ss() As String = Split(CStr(frmThreadTimer.Tag), "/")
                Select Case ss(0)
                    Case "ChangeHScrollValue"
                        'this happens when the user rewinds/move forward the playback position globally
                        Dim newPosition As Integer = CInt(ss(1))

                        'if the project is recording and the new beat is farther away then scrollbar bounds
                        ' then enlarge the bounds so that the user can see the beats while it's moving untill the next bound change
                        If newPosition > HScrollBar1.Maximum AndAlso Project.IsRecording = True Then
                            'If playing the scrollbar is already moving automatically
                            HScrollBar1.Maximum = newPosition + 20
                        End If

                        ' While recording, Maximum is first enlarged past the new position. The
                        ' position is then clamped into 0..Maximum, because a scrollbar throws if
                        ' Value is set outside its range. Example: recording, Maximum 100 and
                        ' position 130 give Maximum 150 and Value 130.
                        newPosition = FixBound(newPosition, 0, HScrollBar1.Maximum)
                        HScrollBar1.Value = newPosition
                        ' Called explicitly because ValueChanged does not fire when the new value
                        ' equals the old one, and the view must still update.
                        HScrollBar1_Scroll(Nothing, Nothing)
                End Select
                frmThreadTimer.Tag = Nothing
            End If
        End SyncLock
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds the channel controls after channels are inserted or removed. A channel is kept only
    ''' if its ID appears in ChannelsOrder and that channel is Visible, so hidden channels also lose
    ''' their controls here.
    ''' </summary>
    Private Sub wProject_UpdateTracksView(ByVal Sender As Object) Handles wProject.UpdateTracksView
        'When some channel is inserted/removed update the TracksView

        'remove deleted channels
        Start:
        ' Removing an item from Channels during For Each would break the enumerator, so after each
        ' removal the scan restarts from the label. The scan ends only after a full pass with
        ' nothing removed.
        For Each tmp As ChannelData In Channels
            'do a search to see if the channel still exists
            Dim trovato As Boolean = False
            For Each id As Long In wProject.ChannelsOrder
                'first on the list of existing channels in the project there is the top channel
                If tmp.ID = id Then trovato = wProject.Channel(id).Visible
            Next
            'if the channel has been deleted
            If trovato = False Then
                'then also remove the controls
                GfControlContainer1.RemoveControl(tmp.TrackEventsCtrl)
                GfControlContainer1.RemoveControl(tmp.TrackSettingsCtrl)
                GfControlContainer1.RemoveControl(tmp.Controller)

                ' All three of the channel's controls are taken out of the container before its
                ' ChannelData is dropped, so none is left drawn without an owner.
                Channels.Remove(tmp)
                GoTo Start
            End If
        Next

        'adds new channels and update existing channels
        UpdateChannelsControls()

        'refresh
        frmTrackEditor_Resize(Nothing, Nothing)
    End Sub

    Private Sub frmTrackEditor_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        ' Wheel scrolling only works when the vertical bar is enabled and no mouse drag is active.
        ' Value moves by Delta/10, so one standard notch (120) moves 12 units, and wheeling away
        ' from the user scrolls up. The result is clamped to the bar's range, then applied through
        ' the Scroll handler.
        If e.Delta <> 0 AndAlso VScrollBar1.Enabled = True AndAlso MouseHandlingMode = MouseHandlingMode_Enum.None Then
            VScrollBar1.Value = FixBound(VScrollBar1.Value - (e.Delta / 10), VScrollBar1.Minimum, VScrollBar1.Maximum)
            VScrollBar1_Scroll(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnEditDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditDefault.Click
        ' Standard mode also asks the project to redraw every events control, using -1 so that
        ' wProject_RedrawEventsCtrl invalidates all channels.
        Mode = Main.GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Standard
        btnEditDefault.BackColor = Color.White
        btnEditBrush.BackColor = Color.Transparent

        Me.Project.RaiseEvent_RedrawEventsCtrl(Me, -1)
    End Sub

    ''' <summary>
    ''' Setting start and end to 0 collapses the brush area on every channel. Outside brush mode
    ''' this does nothing.
    ''' </summary>
    Public Sub ClearBrushSelection()
        'when the user is changing the selection clear all brush selections
        If Mode = Main.GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush Then
            For Each tmp As ChannelData In Channels
                tmp.TrackEventsCtrl.BrushArea.StartBeatN = 0
                tmp.TrackEventsCtrl.BrushArea.EndBeatN = 0
                tmp.TrackEventsCtrl.Redraw()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies one beat range to every channel, so a brush selection spans all tracks. It has an
    ''' effect only in brush mode.
    ''' </summary>
    Public Sub SetAllChannelsBrushArea(ByVal StartBeatN As Double, ByVal EndBeatN As Double)
        If Mode = Main.GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush Then
            For Each tmp As ChannelData In Channels
                tmp.TrackEventsCtrl.BrushArea.StartBeatN = StartBeatN
                tmp.TrackEventsCtrl.BrushArea.EndBeatN = EndBeatN
                tmp.TrackEventsCtrl.Redraw()
            Next
        End If
    End Sub

    Private Sub btnEditBrush_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditBrush.Click
        ' Switching to brush mode only changes the mode and the button highlight. No redraw is
        ' requested here.
        Mode = Main.GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush
        btnEditDefault.BackColor = Color.Transparent
        btnEditBrush.BackColor = Color.White
    End Sub

    Public Sub FocusChannel(ByVal ChannelID As Long)
        Dim chnData As ChannelData = GetChannelData(ChannelID)

        'set focus on the TrackControlData
        If VScrollBar1.Enabled = True Then VScrollBar1.Value = FixBound(chnData.TrackSettingsCtrl.Rect.Y, VScrollBar1.Minimum, VScrollBar1.Maximum)

        'Select
        Dim chn = wProject.Channel(ChannelID)
        ' Audio and MIDI channels are cast separately because each type has its own
        ' ClearChannelSelection. The other channels are cleared first, so only this channel ends
        ' up selected. A channel of any other type is left unchanged.
        If TypeOf chn Is AudioChannel Then
            Dim chn2 As AudioChannel = CType(chn, AudioChannel)
            chn2.ClearChannelSelection()
            chn2.Selected = True
        ElseIf TypeOf chn Is MidiChannel Then
            Dim chn2 As MidiChannel = CType(chn, MidiChannel)
            chn2.ClearChannelSelection()
            chn2.Selected = True
        End If
    End Sub

    Private Sub GfControlContainer1_PaintException(ByVal Ex As System.Exception) Handles GfControlContainer1.PaintException
        ' Saves the project, with True as the second argument, before rethrowing, so the work is
        ' written out before the paint error propagates.
        If wProject IsNot Nothing Then SaveFileManager.SaveProject(wProject, True)
        Throw Ex
    End Sub

    Private Sub GfControlContainer1_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles GfControlContainer1.Click
        Try
            'activate it so that later the mousewheel for moving events work
            GfControlContainer1.Focus()
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub btnVZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVZoomIn.Click, btnVZoomOut.Click
        'When the user clicks a zoom button
        Dim NumMaxZoom As Integer = 3
        ' Each zoom button's Tag holds the step to add to the size index.
        Dim NumClick As Integer = CInt(CType(sender, System.Windows.Forms.Button).Tag)

        'nip the trackcontroller
        For Each ID As Long In Project.ChannelsOrder
            ' Each channel's current height is first snapped to the nearest preset. Adding the
            ' step and clamping to 0..3 then gives the new preset, so zooming past either end
            ' keeps the channel at that end. Example: index 1 plus step 1 gives 2, while index 3
            ' plus 1 stays at 3.
            Dim w As GFTrackEditSettingsCtrl.NewSizeEnum = util_GetTrackHeight(ID)
            w = CType(w + NumClick, GFTrackEditSettingsCtrl.NewSizeEnum)
            w = CType(FixBound(w, 0, NumMaxZoom), GFTrackEditSettingsCtrl.NewSizeEnum)
            util_SetTrackSize(ID, w)
        Next

        'update scrollbar
        UpdateChannelsControls()
        UpdateAllChannelsEvents(False)
        GfControlContainer1.Refresh()

        frmTrackEditor_Resize(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns the preset nearest to the channel's actual height, measured by the ratio of actual
    ''' height to preset rather than the pixel difference. Example: height 70 with presets 40, 60,
    ''' 100 and 160 gives ratios 1.75, 1.17, 0.70 and 0.44. Their distances from 1 are 0.75, 0.17,
    ''' 0.30 and 0.56, so index 1 wins.
    ''' </summary>
    Private Function util_GetTrackHeight(ByVal chnID As Long) As GFTrackEditSettingsCtrl.NewSizeEnum
        'restituisci al sender la grandezza della traccia approssimata a quella che più gli si avvicina.

        Dim chn As Object = Project.Channel(chnID)
        Dim chnData As ChannelData = GetChannelData(chnID)

        ' A channel that is neither audio nor MIDI leaves all four ratios at 0. Every error is
        ' then 1, and index 0 is returned.
        Dim dd(3) As Double
        If TypeOf chn Is AudioChannel Then
            Dim chnA As AudioChannel = CType(chn, AudioChannel)
            Dim ChnHeight As Integer = chnA.HeightPixels
            dd(0) = ChnHeight / chnData.AudioController.HeightSmall
            dd(1) = ChnHeight / chnData.AudioController.HeightMedium
            dd(2) = ChnHeight / chnData.AudioController.HeightLarge
            dd(3) = ChnHeight / chnData.AudioController.HeightHuge
        ElseIf TypeOf chn Is MidiChannel Then
            Dim chnM As MidiChannel = CType(chn, MidiChannel)
            Dim ChnHeight As Integer = chnM.HeightPixels
            dd(0) = ChnHeight / chnData.MidiController.HeightSmall
            dd(1) = ChnHeight / chnData.MidiController.HeightMedium
            dd(2) = ChnHeight / chnData.MidiController.HeightLarge
            dd(3) = ChnHeight / chnData.MidiController.HeightHuge
        End If

        'trova il valore più piccolo
        Dim MinErr As Double = 10000
        Dim MinErrIndex As Integer = 0
        For x As Integer = 0 To 3
            Dim v As Double = Math.Abs(1 - dd(x))
            If v < MinErr Then
                MinErr = v
                MinErrIndex = x
            End If
        Next
        Return CType(MinErrIndex, GFTrackEditSettingsCtrl.NewSizeEnum)
    End Function

    Private Sub ScaleToDPI()
        ' The scrollbar thickness is always scaled. The button images are replaced with resized
        ' copies only when the horizontal DPI differs from 96, and any exception during that step
        ' is ignored.
        VScrollBar1.Width = GUIControls.DPI.ScaleX(VScrollBar1.Width)
        HScrollBar1.Height = GUIControls.DPI.ScaleY(HScrollBar1.Height)

        'in DPI > 96%, we need to scale TrackEditSettingsCtrl and TrackEventsCtrl toolbars images,
        'because DPI can be an odd value, the original image is just too small.
        If GUIControls.DPI.GetDpiX <> 96 Then
            Try
                Dim WorkingList() As Button = {btnEditBrush, btnEditDefault}
                For Each ctrl As Button In WorkingList
                    With ctrl
                        If .Image IsNot Nothing Then
                            Dim NewImage As New Bitmap(.Image, GUIControls.DPI.ScaleX(.Image.Width), GUIControls.DPI.ScaleY(.Image.Height))
                            .Image = NewImage
                        End If
                    End With
                Next
            Catch ex As Exception
                ' nothing, just avoid the NPE Kaboom
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Every item, separators included, is wired to the single Global_ContextMenu_Click handler. In
    ''' WinForms a MenuItem whose text is "-" is drawn as a separator.
    ''' </summary>
    Private Sub pvLoadContextMenus()
#Region "audio event menu"
        With AudioEvent_ContextMenu.MenuItems
            Dim tmp = .Add("Gain", AddressOf Global_ContextMenu_Click)
            .Add("-", AddressOf Global_ContextMenu_Click)
            .Add("Cut", AddressOf Global_ContextMenu_Click)
            .Add("Copy", AddressOf Global_ContextMenu_Click)
            .Add("Delete", AddressOf Global_ContextMenu_Click)
            .Add("-", AddressOf Global_ContextMenu_Click)
            .Add("Split", AddressOf Global_ContextMenu_Click)
            .Add("-", AddressOf Global_ContextMenu_Click)
            Dim amenu As MenuItem
            amenu = .Add("Fade In", AddressOf Global_ContextMenu_Click)
            Dim smenu As MenuItem
            smenu = amenu.MenuItems.Add("Set", AddressOf Global_ContextMenu_Click)
            ' The Fade In and Fade Out submenus both contain items named "Set" and "Clear", so the
            ' Tag tells the handler which fade the item belongs to.
            smenu.Tag = "fade in"
            smenu = amenu.MenuItems.Add("Clear", AddressOf Global_ContextMenu_Click)
            smenu.Tag = "fade in"
            amenu = .Add("Fade Out", AddressOf Global_ContextMenu_Click)
            smenu = amenu.MenuItems.Add("Set", AddressOf Global_ContextMenu_Click)
            smenu.Tag = "fade out"
            smenu = amenu.MenuItems.Add("Clear", AddressOf Global_ContextMenu_Click)
            smenu.Tag = "fade out"
            .Add("-", AddressOf Global_ContextMenu_Click)
            .Add("Crossfade", AddressOf Global_ContextMenu_Click)
            .Add("-", AddressOf Global_ContextMenu_Click)
            .Add("Properties", AddressOf Global_ContextMenu_Click)
        End With
#End Region
#Region "automation point menu"
        With AutomationPoint_ContextMenu.MenuItems
            .Add("Remove", AddressOf Global_ContextMenu_Click)
        End With
#End Region
#Region "automation line menu"
        With AutomationLine_ContextMenu.MenuItems
            .Add("Add point", AddressOf Global_ContextMenu_Click)
        End With
#End Region
#Region "channeltitlebar menu"
        With ChannelTitleBar_ContextMenu.MenuItems
            Dim amenu As MenuItem = .Add("Insert", AddressOf Global_ContextMenu_Click)
            With amenu.MenuItems
                Dim smenu As MenuItem
                smenu = .Add("Music Channel", AddressOf Global_ContextMenu_Click)
                ' All three Insert items share the tag "addchannel", so a click produces entries
                ' such as "Music Channel;addchannel". The Main item is also given a Name.
                smenu.Tag = "addchannel"
                smenu = .Add("Recording Channel", AddressOf Global_ContextMenu_Click)
                smenu.Tag = "addchannel"
                smenu = .Add("Main", AddressOf Global_ContextMenu_Click)
                smenu.Name = "Main"
                smenu.Tag = "addchannel"
            End With
            .Add("Clone...", AddressOf Global_ContextMenu_Click)
            .Add("-", AddressOf Global_ContextMenu_Click)
            .Add("Delete", AddressOf Global_ContextMenu_Click)
            .Add("-", AddressOf Global_ContextMenu_Click)
            .Add("Properties", AddressOf Global_ContextMenu_Click)
        End With
#End Region
    End Sub

    Private Sub Global_ContextMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'qui arrivano gli eventi di tutti i Global_ContextMenu
        Dim amenu As MenuItem = CType(sender, MenuItem)
        ' Records only which item was clicked and takes no action itself: the item's text, plus
        ' ";" and the Tag when one is set, for example "Set;fade out".
        GlobalContextMenu_ClickedItem = amenu.Text
        If amenu.Tag IsNot Nothing Then
            GlobalContextMenu_ClickedItem += ";" + amenu.Tag
        End If
    End Sub

#Region "Events Raised by TrackEventsCtrl childrens (TrackEventsCtrl_BG and TrackEventsCtrl)"

    Private Sub evRightClicked(ByVal Sender As Main.GFTrackEventsCtrlParentClass, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
        Dim ChannelID As Long = 0
        ' Looks the event up by ID across the project. Only wave events are passed to the audio
        ' event right-click handling, and right-clicks on other event types are ignored here.
        If TypeOf wProject.Util.FindEvent(EventID, ChannelID) Is WaveEventClass Then
            AudioEvent_RightClicked(Sender, EventID, X, Y)
        End If
    End Sub
#End Region


End Class
