' Runs the track editor's right-click menus for audio events, automation points and lines, channel
' title bars and the empty grid, and connects each track events control's events to this form's
' handlers. Every menu is handled the same way: clear GlobalContextMenu_ClickedItem, show the
' menu, pump messages with Application.DoEvents, then dispatch on the lowercased string the shared
' click handler stored. Edits that change the project save an undo state before the change and
' register the UndoClass only after it succeeds. Channel views are then refreshed through
' UpdateChannelEvents. The fade and move start handlers only set MouseHandlingMode and the
' starting mouse values that later mouse handling reads.
Imports AudioEngine
Imports GUIControls
Imports Main.GlobalModule

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form

#Region "Private declarations"

#Region "MouseMoves"

#End Region

#Region "Timer move events"

#End Region ' Timer move events

#End Region

#Region "Private subs/functions"

#Region "popup menu events"

    ''' <summary>
    ''' Rebuilds the gain submenu on each right-click from fixed steps of +6 to -9 dB and checks the
    ''' entry equal to the event's current gain. A gain that falls strictly between two steps gets
    ''' its own checked entry inserted between them; for example, gain 2 is added after the 3 dB
    ''' entry because 3 &gt; 2 &gt; 1.5. A gain outside the range, such as 10, matches nothing and
    ''' is appended at the end.
    ''' </summary>
    Private Sub AudioEvent_RightClicked(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
        ' The found event must be a WaveEventClass; DirectCast throws for any other type.
        Dim _WaveEvent As WaveEventClass = DirectCast(Me.wProject.Util.FindEvent(EventID, 0), WaveEventClass)
        Dim i, len As Integer
        Dim arr() As Double = {6, 3, 1.5, 0, -1.5, -3, -6, -9}
        Dim mi As MenuItem
        Dim gainFound As Boolean = False
        Dim sm As MenuItem

        ' Item 0 is taken to be the gain submenu; clearing it first stops entries from piling up
        ' across repeated right-clicks.
        mi = AudioEvent_ContextMenu.MenuItems(0)
        ' len is the upper bound (7), not the count, so the loop includes the last step and the i
        ' < len guard below keeps arr(i + 1) inside the array.
        len = arr.GetUpperBound(0)
        mi.MenuItems.Clear()
        For i = 0 To len
            sm = mi.MenuItems.Add(Format(arr(i), "#0.0") & " dB", AddressOf Global_ContextMenu_Click)
            If arr(i) = _WaveEvent.Gain Then
                sm.Checked = True
                gainFound = True
            End If
            ' Only the caption changes for 0 dB; the tag still carries the number so the choice
            ' parses like any other step.
            If arr(i) = 0 Then sm.Text = "None"
            ' The Case Else branch below expects the clicked-item string to carry this tag as its
            ' second ';'-separated part.
            sm.Tag = "gain:" & CStr(arr(i))


            If i < len AndAlso (_WaveEvent.Gain < arr(i) And _WaveEvent.Gain > arr(i + 1)) Then
                sm = mi.MenuItems.Add(Format(_WaveEvent.Gain, "#0.0") & " dB", AddressOf Global_ContextMenu_Click)
                sm.Tag = "gain:" & CStr(_WaveEvent.Gain)
                sm.Checked = True
                gainFound = True
            End If

        Next i

        ' Reached when the gain equals no step and lies between no pair of steps, which only
        ' happens above +6 or below -9.
        If Not gainFound Then
            sm = mi.MenuItems.Add(Format(_WaveEvent.Gain, "#0.0") & " dB", AddressOf Global_ContextMenu_Click)
            sm.Tag = "gain:" & CStr(_WaveEvent.Gain)
            sm.Checked = True
            gainFound = True
        End If

        ' Cleared before showing so that an empty value afterwards means the menu closed without a
        ' choice.
        GlobalContextMenu_ClickedItem = ""
        AudioEvent_ContextMenu.Show(Me, New Point(GfControlContainer1.Left + X, GfControlContainer1.Top + Y))
        ' Processes queued messages after the menu closes so the click handler can store the
        ' chosen item before it is read.
        Application.DoEvents()
        If GlobalContextMenu_ClickedItem = "" Then Exit Sub

        Select Case LCase$(GlobalContextMenu_ClickedItem)
            ' Cut and copy differ only in the first argument; the second tells the clipboard
            ' whether the editor is in brush mode.
            Case "cut" : ProjectClass.Clipboard.Copy(True, Me.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush)
            Case "copy" : ProjectClass.Clipboard.Copy(False, Me.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush)
            Case "delete" : DeleteSelectedEvents(0)
            Case "split" : pvSplitSelectedEvents()

            Case "clear;fade in" : pvClearSelectedEventsFade(True)
            Case "clear;fade out" : pvClearSelectedEventsFade(False)
            Case "set;fade in" : pvSetSelectedEventsFadeByCursor(True)
            Case "set;fade out" : pvSetSelectedEventsFadeByCursor(False)
            ' The sender channel's events are snapshotted and locked while the dialog is open.
            ' Both dialog outcomes unlock the list, but only OK records the undo entry and
            ' refreshes the channel.
            Case "properties"
                Dim fEventProps As New frmWaveEventProperties
                fEventProps.wEvent = _WaveEvent
                fEventProps.Project = Me.wProject
                Dim UndoObj As New UndoClass
                UndoObj.ChannelID = 0
                UndoObj.UndoType = UndoState.UndoStateTypeENUM.Events
                UndoObj.Title = "change event properties"
                Dim st As New UndoState.EventsCopy
                st.SaveState(Me.wProject, Sender.SourceChannelID)
                Me.Project.AudioChannel(Sender.SourceChannelID).AudioEngineEvents.LockEventList()

                If fEventProps.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                    Me.Project.AudioChannel(Sender.SourceChannelID).AudioEngineEvents.UnLockEventList()
                    UndoObj.States.Add(st)
                    Me.wProject.Undo.AddUndo(UndoObj) 'add undo state
                    Me.UpdateChannelEvents(Sender.SourceChannelID)

                    ' Raised after the accepted edit so listeners can react to any change in
                    ' project length.
                    Me.wProject.RaiseEvent_ProjectLengthChanged(Me)
                Else
                    Me.Project.AudioChannel(Sender.SourceChannelID).AudioEngineEvents.UnLockEventList()
                End If

            Case "crossfade"
                pvCrossfadeSelectedEvents()
            Case Else
                Dim sa() As String
                ' Example: a string ending in ";gain:-1.5" splits so sa(1) is "gain:-1.5", and Mid
                ' from position 6 yields "-1.5". CStr and CDbl both use the current culture, so
                ' the value written into the tag parses back the same way.
                sa = Split(GlobalContextMenu_ClickedItem, ";")
                If sa.Count > 1 Then
                    If Strings.Left(sa(1), 5) = "gain:" Then
                        Dim NewGain As Double
                        NewGain = CDbl(Mid(sa(1), 6, sa(1).Length - 5))
                        pvSetSelectedEventsGain(NewGain)

                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Snapshots every channel that has selected events, runs the crossfade across the project,
    ''' then refreshes only those snapshotted channels. The undo entry is added only when at least
    ''' one snapshot exists.
    ''' </summary>
    Private Sub pvCrossfadeSelectedEvents()
        'prepare undo state
        Dim UndoObj As New UndoClass
        UndoObj.ChannelID = 0
        UndoObj.UndoType = UndoState.UndoStateTypeENUM.Events
        UndoObj.Title = "Crossfade event(s)"

        For Each chn As AudioChannel In Project.AudioChannels
            If Project.Util.ChannelHasSelectedEvents(chn.ID) Then
                Dim st As New UndoState.EventsCopy
                st.SaveState(Project, chn.ID)
                UndoObj.States.Add(st)
            End If

        Next

        Project.Edit.Events.CrossfadeSelectedEvents()

        If UndoObj.States.Count > 0 Then
            ' Only EventsCopy states are added above, so this typed loop cannot meet another state
            ' type.
            For Each st As UndoState.EventsCopy In UndoObj.States
                UpdateChannelEvents(st.ChannelID)
            Next
            Project.Undo.AddUndo(UndoObj) 'add undo state
        End If

    End Sub

    ''' <summary>
    ''' The menu opens at the mouse position, not at the control-relative point; only "remove" is
    ''' handled and any other choice beeps.
    ''' </summary>
    Private Sub evAutomationPointRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal AutomationID As Long, ByVal PointID As Long)
        GlobalContextMenu_ClickedItem = ""
        AutomationPoint_ContextMenu.Show(Me, Me.PointToClient(Cursor.Position))
        Application.DoEvents()
        If GlobalContextMenu_ClickedItem = "" Then Exit Sub

        Select Case LCase$(GlobalContextMenu_ClickedItem)
            Case "remove" : pvDeleteSelectedAutomationPoints(True, True, Nothing)
            Case Else
                Beep()
        End Select
    End Sub

    ''' <summary>
    ''' Adds an automation point where the line was right-clicked, with X and Y converted to beat
    ''' and value after the menu closes.
    ''' </summary>
    Private Sub evAutomationLineRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal AutomationID As Long, ByVal X As Integer, ByVal Y As Integer)
        GlobalContextMenu_ClickedItem = ""
        AutomationLine_ContextMenu.Show(Me, Me.PointToClient(Cursor.Position))
        Application.DoEvents()
        If GlobalContextMenu_ClickedItem = "" Then Exit Sub


        ' Pixels to beats plus the view's start beat. For example, X = 200 at 50 pixels per beat
        ' with ViewBeatPos 8 gives beat 12.
        Dim BeatNum As Double = (CDbl(X) / CDbl(Me.ViewPixelsPerBeat)) + Me.ViewBeatPos
        ' Normalized value measured up from the control's bottom: with Height 100, Y = 25 gives
        ' 0.75, Y = 0 gives 1 and Y = Height gives 0.
        Dim PointY As Double = (CDbl(Sender.Rect.Height - Y) / CDbl(Sender.Rect.Height))

        Select Case LCase$(GlobalContextMenu_ClickedItem)
            Case "add point"

                Dim Automation As AutomationClass

                ' The automation state is saved before AddPoint so that undo restores the lane
                ' without the new point.
                Dim UndoObj As New UndoClass
                UndoObj.ChannelID = Sender.SourceChannelID
                UndoObj.UndoType = UndoState.UndoStateTypeENUM.Automation
                UndoObj.Title = "add automation point"
                Dim st As New UndoState.AutomationEvents
                st.AutomationID = AutomationID
                st.SaveState(Me.wProject, Sender.SourceChannelID)
                UndoObj.States.Add(st)

                Automation = Me.wProject.Util.GetAutomationObj(Sender.SourceChannelID, AutomationID)
                ' The lane's list is locked only for the duration of the insert.
                Automation.LockEventList()
                Me.wProject.Edit.Automation.AddPoint(Automation, BeatNum, PointY)
                Automation.UnLockEventList()

                Sender.Redraw()
                Me.wProject.Undo.AddUndo(UndoObj) 'add undo state

        End Select

    End Sub

#End Region

#Region "Channels title Context Menu"

    ''' <summary>
    ''' Shows the channel title bar menu and carries out deleting, property editing, cloning or
    ''' adding a channel next to the clicked one.
    ''' </summary>
    Private Sub Show_ChannelTitleBar_ContextMenu(ByVal ChannelID As Long)
        GlobalContextMenu_ClickedItem = ""

        'add defaults--------------------
        Try
            Dim mm() As MenuItem = ChannelTitleBar_ContextMenu.MenuItems.Find("Main", True)
            ' Enables "Main" only while the project can take another main channel.
            mm(0).Enabled = Project.Audio.CanAddNewMainChannel()
        Catch ex As Exception
        End Try

        ChannelTitleBar_ContextMenu.Show(Me, Me.PointToClient(Cursor.Position))
        Application.DoEvents()
        If GlobalContextMenu_ClickedItem = "" Then Exit Sub

        Select Case LCase$(GlobalContextMenu_ClickedItem)
            ' Channel state is saved before removal. The channel's three controls and its
            ' ChannelData are dropped, and undo is recorded, only when RemoveChannel reports
            ' success.
            Case "delete"

                Dim UndoObj As New UndoClass
                UndoObj.ChannelID = ChannelID
                UndoObj.UndoType = UndoState.UndoStateTypeENUM.ChannelCopy
                UndoObj.Title = "remove channel (" & wProject.Util.GetChannelName(ChannelID) & ")"
                Dim st As New UndoState.ChannelRemoved
                st.SaveState(wProject, ChannelID)
                UndoObj.States.Add(st)
                If wProject.Edit.Track.RemoveChannel(ChannelID) Then

                    Dim chn As ChannelData = GetChannelData(ChannelID)
                    Me.GfControlContainer1.RemoveControl(chn.Controller)
                    Me.GfControlContainer1.RemoveControl(chn.TrackEventsCtrl)
                    Me.GfControlContainer1.RemoveControl(chn.TrackSettingsCtrl)
                    Me.Channels.Remove(chn)

                    ' Relayout after the container has lost the channel's controls.
                    Me.UpdateChannelsControls()
                    wProject.Undo.AddUndo(UndoObj) 'add undo state
                End If

            Case "properties"
                Dim frm As New frmChnProperties
                frm.Project = Me.wProject
                frm.ChannelID = ChannelID
                ' The dialog result is ignored and no undo entry is created for property changes.
                frm.ShowDialog(Me)
            Case "clone..."
                'clone channel
                Dim frm As New frmCloneAudioChannel
                frm.SrcChannelID = ChannelID
                frm.Project = Me.Project
                frm.ShowDialog(Me)
            Case Else
                ' Add-channel items end in ";addchannel"; the lowercased text before it picks the
                ' type, so "Music Channel;addchannel" selects "music channel".
                If Microsoft.VisualBasic.Right$(GlobalContextMenu_ClickedItem, Len(";addchannel")) = ";addchannel" Then
                    Dim NewChannelID As Long
                    Select Case LCase$(Mid$(GlobalContextMenu_ClickedItem, 1, Len(GlobalContextMenu_ClickedItem) - Len(";addchannel")))
                        Case "music channel"
                            NewChannelID = Project.Edit.Track.AddNewMusicTrack()
                            'add undo point

                            utilAddNewChannelUndo(NewChannelID, "music channel")


                        Case "recording channel", "audio channel"
                            NewChannelID = Project.Edit.Track.AddNewAudioTrack()
                            'add undo point

                            utilAddNewChannelUndo(NewChannelID, "channel")

                        ' "auxiliar" and "subgroup" both create a subgroup with the same undo
                        ' caption.
                        Case "auxiliar"
                            NewChannelID = Project.Edit.Track.AddNewSubGroup()
                            'add undo point

                            utilAddNewChannelUndo(NewChannelID, "subgroup")

                        Case "subgroup"
                            NewChannelID = Project.Edit.Track.AddNewSubGroup()
                            'add undo point

                            utilAddNewChannelUndo(NewChannelID, "subgroup")

                        Case "main"
                            ' Checked again here because the enabling at the top may have been
                            ' skipped when its Try failed.
                            If Me.Project.Audio.CanAddNewMainChannel() = False Then
                                MsgBox("All outputs already have main faders assigned to them")
                                Exit Sub
                            End If
                            NewChannelID = Project.Edit.Track.AddNewMain()

                            'add undo point
                            utilAddNewChannelUndo(NewChannelID, "main")

                        Case "midi channel"
                            NewChannelID = Project.Edit.Track.AddNewMidiTrack()

                            'add undo point
                            utilAddNewChannelUndo(NewChannelID, "midi")

                    End Select
                    'update channels order
                    Dim NewOrder As New List(Of Long)
                    ' Copies every entry except the last and puts NewChannelID just before the
                    ' clicked channel. Example: order [1, 2, 5], ChannelID 2 and NewChannelID 5
                    ' give [1, 5, 2].
                    For i As Integer = 0 To wProject.ChannelsOrder.Count - 2
                        If wProject.ChannelsOrder(i) = ChannelID And wProject.ChannelsOrder(i) <> NewChannelID Then
                            NewOrder.Add(NewChannelID)
                        End If
                        NewOrder.Add(wProject.ChannelsOrder(i))
                    Next
                    wProject.ChannelsOrder = NewOrder

                    ' Runs after reordering so main channels end up after the newly placed
                    ' channel.
                    Project.Edit.Track.PutMainsAtLast()

                Else
                    Beep()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Records a track-type undo entry for a channel that already exists, with its ChannelAdded
    ''' state saved under the given caption.
    ''' </summary>
    Private Sub utilAddNewChannelUndo(ByVal NewChannelID As Long, ByVal UndoCaption As String)
        Dim UndoObj As New UndoClass("add " & UndoCaption, NewChannelID, UndoState.UndoStateTypeENUM.Track, 0)
        Dim st As New UndoState.ChannelAdded
        st.ChannelID = NewChannelID
        st.UndoType = UndoState.UndoStateTypeENUM.Track
        st.SaveState(Project, NewChannelID)
        UndoObj.States.Add(st)
        Project.Undo.AddUndo(UndoObj)
    End Sub

#Region "Add Audio File"
    ''' <summary>
    ''' Picks one audio file, checks it through AudioFileInfo.Valid, and lets frmAddAudioFile adjust
    ''' the insert position. The file is then added to the channel whose ID evGridRightClick stored
    ''' in the grid menu's Tag.
    ''' </summary>
    Private Sub ctBtn_AddAudioFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctBtn_AddAudioFile.Click
        Dim dlg As New OpenFileDialog
        dlg.Title = "Add audio file"
        dlg.AddExtension = True
        dlg.DefaultExt = "*.m4a;*.mp4;*.mp3;*.wma;*.wav;*.ogg;*.flac"
        dlg.Filter = "Music files|*.m4a;*.mp4;*.mp3;*.wma;*.wav;*.ogg;*.flac|All files|*.*"
        dlg.RestoreDirectory = True
        dlg.CheckFileExists = True
        dlg.CheckPathExists = True
        dlg.Multiselect = False
        If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        If dlg.FileName = "" Then Exit Sub

        Dim fInfo As AudioFileInfo = New AudioFileInfo(dlg.FileName)

        If fInfo.Valid = True Then
            Dim prjBeatPos As Double = Project.Cursor.Position
            Dim fQuery As frmAddAudioFile
            fQuery = New frmAddAudioFile
            fQuery.File = dlg.FileName
            fQuery.Project = Project
            fQuery.CurPosition = prjBeatPos
            fQuery.CheckBox1.Checked = False
            ' Only Cancel aborts; any other dialog result goes on to add the file.
            If fQuery.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then Exit Sub

            ' The Tag holds the SourceChannelID that evGridRightClick set before showing this
            ' menu.
            Dim CurChn As AudioChannel = Project.AudioChannel(CInt(mnuAudChannelGridRClick.Tag))
            frmMainObj.pvAddAudioFile(fInfo, CurChn, fQuery.CurPosition, fQuery.CheckBox2.Checked)
        Else
            MsgBox("Invalid file", , "Error")
        End If
    End Sub

    ''' <summary>
    ''' Pastes at the cursor position that evGridRightClick saved in the button's Tag when it
    ''' enabled the button.
    ''' </summary>
    Private Sub ctBtn_Paste1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctBtn_Paste1.Click
        Dim PastePos As Double = CDbl(ctBtn_Paste1.Tag)
        ProjectClass.Clipboard.PasteAt(PastePos, Me, False)
    End Sub
#End Region

#End Region

#End Region

#Region "Editor events"
#End Region ' Editor events

    ''' <summary>
    ''' Subscribes this form to every event a track events control raises; calling it twice for the
    ''' same control would make each handler run twice per event.
    ''' </summary>
    Public Sub AddHandler_iGFTrackEventCtrl(ByVal TrackEventsCtrl As iGFTrackEventCtrl)
        AddHandler TrackEventsCtrl.evClearSelection, AddressOf Me.evClearSelection
        AddHandler TrackEventsCtrl.evSelectionChanged, AddressOf Me.evSelectionChanged
        AddHandler TrackEventsCtrl.evStartSelection, AddressOf Me.evStartSelection

        AddHandler TrackEventsCtrl.evStartMove, AddressOf Me.evStartMove
        AddHandler TrackEventsCtrl.evStartResizeRight, AddressOf Me.evStartResizeRight
        AddHandler TrackEventsCtrl.evStartResizeLeft, AddressOf Me.evStartResizeLeft
        AddHandler TrackEventsCtrl.evPaintGrid, AddressOf Me.evPaintGrid
        AddHandler TrackEventsCtrl.evClickPlaybackCursor, AddressOf Me.evClickPlaybackCursor
        AddHandler TrackEventsCtrl.evStartBrush, AddressOf Me.evStartBrush

        AddHandler TrackEventsCtrl.evStartFadeIn, AddressOf Me.evStartFadeIn
        AddHandler TrackEventsCtrl.evStartFadeOut, AddressOf Me.evStartFadeOut

        AddHandler TrackEventsCtrl.evRightClicked, AddressOf Me.evRightClicked

        AddHandler TrackEventsCtrl.evStartAutomationMove, AddressOf Me.evStartAutomationMove

        AddHandler TrackEventsCtrl.evAutomationPointRightClick, AddressOf Me.evAutomationPointRightClick
        AddHandler TrackEventsCtrl.evAutomationLineRightClick, AddressOf Me.evAutomationLineRightClick

        AddHandler TrackEventsCtrl.evGridRightClick, AddressOf Me.evGridRightClick

    End Sub

    ''' <summary>
    ''' Ignored while playing or recording. evClickPlaybackCursor is called with the click X before
    ''' Project.Cursor.Position is read as the paste position.
    ''' </summary>
    Private Sub evGridRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal X As Integer, ByVal Y As Integer)

        If Project.IsPlayingOrRecording Then Exit Sub

        If IsNothing(Sender) Then Exit Sub
        Me.evClickPlaybackCursor(Sender, X)
        If TypeOf Sender Is GFAudioTrackEventsCtrl Then
            Dim chn As AudioChannel = Project.AudioChannel(Sender.SourceChannelID)
            ' Only input-type audio channels get the grid menu; other audio channel types return
            ' without showing it.
            If chn.Type <> AudioChannel.AudioChannelType.Input Then Exit Sub
            ctBtn_Paste1.Enabled = False
            ' Paste is enabled only when the clipboard has data and accepts this channel as a
            ' target.
            If ProjectClass.Clipboard.HasData = True AndAlso ProjectClass.Clipboard.PrepareToPaste(Sender.SourceChannelID) Then
                ctBtn_Paste1.Enabled = True
                ctBtn_Paste1.Tag = Project.Cursor.Position
            End If

            mnuAudChannelGridRClick.Tag = Sender.SourceChannelID
            ' Y is shifted by the ruler's bottom edge to turn control coordinates into form
            ' coordinates; X is used unchanged.
            mnuAudChannelGridRClick.Show(Me, X, Y + RulerPanel.Bottom)
        Else
            'midi track
        End If

    End Sub

    ''' <summary>
    ''' Moves the container's client rectangle to start at EventsStartX, keeping its width, and
    ''' repaints that area.
    ''' </summary>
    Private Sub InvalidateAllEventsView()
        Dim rct As Rectangle = GfControlContainer1.ClientRectangle
        rct.X = EventsStartX
        GfControlContainer1.Invalidate(rct)

    End Sub

    ''' <summary>
    ''' Rebuilds the channel's event display and then repaints its area. RedrawChannelEvents below
    ''' repaints the same area without rebuilding.
    ''' </summary>
    Public Sub UpdateChannelEvents(ByVal ChannelID As Long)
        Dim chnData As ChannelData = GetChannelData(ChannelID)
        chnData.TrackEventsCtrl.UpdateEvents()
        Dim rct As Rectangle = chnData.TrackEventsCtrl.Rect
        ' Non-audio channels are shifted right by a DPI-scaled 45 pixels for their name buttons;
        ' the rectangle then starts one pixel further right.
        If chnData.IsAudioChannel = False Then
            rct.Offset(GUIControls.DPI.ScaleX(45), 0) 'name buttons
        End If
        rct.X += 1
        GfControlContainer1.Invalidate(rct)

    End Sub

    Public Sub RedrawChannelEvents(ByVal ChannelID As Long)
        Dim chnData As ChannelData = GetChannelData(ChannelID)
        Dim rct As Rectangle = chnData.TrackEventsCtrl.Rect
        If chnData.IsAudioChannel = False Then
            rct.Offset(GUIControls.DPI.ScaleX(45), 0) 'name buttons
        End If
        rct.X += 1
        GfControlContainer1.Invalidate(rct)
    End Sub

    ''' <summary>
    ''' When a wave event's selection changes in a channel in EditMode All, the automation points
    ''' inside that event's beat span are selected or unselected in every visible automation lane of
    ''' the channel. Editor_SelectionChanged is raised for every call.
    ''' </summary>
    Private Sub evSelectionChanged(ByVal Sender As Object, ByVal SelectedEvent As Object)

        'update automation selection
        If SelectedEvent Is Nothing = False AndAlso TypeOf SelectedEvent Is WaveEventClass Then
            If Not Sender Is Nothing AndAlso TypeOf Sender Is GFTrackEventsCtrlParentClass Then
                Dim SenderCtrl As GFTrackEventsCtrlParentClass = DirectCast(Sender, GFTrackEventsCtrlParentClass)
                Dim ChannelID As Long = SenderCtrl.SourceChannelID
                If Me.Project.AudioChannel(ChannelID).EditMode = GFTrackEditSettingsCtrl.EditModeENUM.All Then
                    Dim v As Boolean = True
                    ' With Ctrl or Shift held, v becomes False and is passed as the last argument
                    ' of SelectPoints and UnSelectPoints.
                    If Util.IsCtrlKeyPressed OrElse Util.IsShiftKeyPressed Then v = False

                    'select events
                    Dim audchn As AudioChannel = Project.AudioChannel(ChannelID)
                    If Not audchn Is Nothing Then
                        For Each Automation As AutomationClass In audchn.Automation
                            If Automation.Visible Then
                                Dim _WaveEvent As WaveEventClass = DirectCast(SelectedEvent, WaveEventClass)
                                If _WaveEvent.Selected Then
                                    Project.Edit.Automation.SelectPoints(Automation, _WaveEvent.BeatPos, _WaveEvent.GetEndBeatN(Project.AudioEngine.MidiClock, 0), v)
                                Else
                                    Project.Edit.Automation.UnSelectPoints(Automation, _WaveEvent.BeatPos, _WaveEvent.GetEndBeatN(Project.AudioEngine.MidiClock, 0), v)
                                End If
                            End If
                        Next

                    End If
                End If
            End If
        End If


        RaiseEvent Editor_SelectionChanged()
    End Sub

#Region "Fade events"

#Region "evStartFadeIn"

    ''' <summary>
    ''' Starts a fade drag from the clicked waveform. An unselected waveform first clears selection
    ''' in all channels and then becomes the only selection, on both the engine event and the
    ''' control.
    ''' </summary>
    Private Sub evStartFadeIn(ByVal Sender As GFWaveformCtrl, ByVal X As Integer)
        EvHandling_CancelAutoScroll = True

        pvSaveMouseDownStatus(X, 0)

        PrevDifX = 0
        PrevMouseX = X
        MouseHandlingMode = MouseHandlingMode_Enum.SetFadeIn

        If Sender.Selected = False Then

            For Each chn As ChannelData In Channels
                chn.TrackEventsCtrl.ClearSelection()
            Next

            Dim _WaveEvent As WaveEventClass = DirectCast(Me.wProject.Util.FindEvent(Sender.EventID, 0), WaveEventClass)
            _WaveEvent.Selected = True

            Sender.Selected = True

        End If
    End Sub

#End Region

    ''' <summary>
    ''' Reuses the fade-in setup and then overwrites MouseHandlingMode, so SetFadeOut must be
    ''' assigned after the call.
    ''' </summary>
    Private Sub evStartFadeOut(ByVal Sender As GFWaveformCtrl, ByVal X As Integer)
        Me.evStartFadeIn(Sender, X)
        EvHandling_CancelAutoScroll = True
        MouseHandlingMode = MouseHandlingMode_Enum.SetFadeOut

    End Sub


#Region ""

    ''' <summary>
    ''' Audio channels are processed in order, so any listed before a non-audio channel are already
    ''' updated when the exception is thrown.
    ''' </summary>
    Private Sub pvUtil_CreateZoneAutoPoints_ForAllChannels()
        For Each chn As ChannelData In Channels
            If chn.IsAudioChannel = True Then
                pvUtil_CreateZoneAutoPoints_ForAudio(chn)
            Else
                Throw New Exception("pvUtil_CreateZoneAutoPoints_ForAllChannels: Midi not supported")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each selected event adds a ZoneStartSel point at its start beat and a ZoneEndSel point at
    ''' its end beat. For example, an event from beat 4 to 8 adds points at 4 and 8, and the pairs
    ''' are turned into the editor's move zones.
    ''' </summary>
    Private Sub pvUtil_CreateZoneAutoPoints_ForAudio(ByVal Chn As ChannelData)
        Dim AudChn As AudioChannel = Chn.AudioChannel

        Dim ZoneList As New List(Of AudioEngine.AutomationClass.AutomationPointClass)
        For Each ev As WaveEventClass In AudChn.AudioEngineEvents.EventsList
            If ev.Selected Then
                Dim StartPos As Double = ev.BeatPos
                Dim EndPos As Double = ev.GetEndBeatN(Project.AudioEngine.MidiClock, 0)
                'add point start point
                Dim Pt As AudioEngine.AutomationClass.AutomationPointClass
                Pt = New AudioEngine.AutomationClass.AutomationPointClass
                Pt.BeatN = StartPos
                Pt.Flag = AutomationClass.AutomationPointClass.AutoPointFlagENUM.ZoneStartSel
                ZoneList.Add(Pt)
                'add point end point
                Pt = New AudioEngine.AutomationClass.AutomationPointClass
                Pt.BeatN = EndPos
                Pt.Flag = AutomationClass.AutomationPointClass.AutoPointFlagENUM.ZoneEndSel
                ZoneList.Add(Pt)
            End If
        Next

        Chn.TrackEventsCtrl.AutomationEditor.MovePointZones = GFAutomationEditor.MovePointZone.GenerateZoneList(ZoneList)
    End Sub
#End Region

    ''' <summary>
    ''' Ignored while another mouse operation is in progress. For audio controls it records the
    ''' source channel; for others MoveStartTrackID keeps its previous value.
    ''' </summary>
    Private Sub evStartMove(ByVal sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)

        If MouseHandlingMode <> MouseHandlingMode_Enum.None Then Exit Sub

        EvHandling_CancelAutoScroll = True
        If TypeOf sender Is GFAudioTrackEventsCtrl Then
            VerticalMoveMode = WorkMode_Enum.Audio
            MoveStartTrackID = DirectCast(sender, GFAudioTrackEventsCtrl).SourceChannelID
        Else
            VerticalMoveMode = WorkMode_Enum.Midi
        End If
        pvSaveMouseDownStatus(X, Y)
        MoveAutomation_ClickedPointID = 0
        MouseHandlingMode = MouseHandlingMode_Enum.MoveEvents
        ' Cleared so that the press alone does not count as a move.
        MoveStarted = False
        MoveClickedEventID = EventID

        PrevDifX = 0
        PrevDifY = 0

    End Sub

#Region "Ruler control events"

#Region "Moving automation points"


#Region "Autoscroll Event"


#End Region

#End Region

#End Region

#Region "Vertical scroll"

#End Region

#End Region

End Class
