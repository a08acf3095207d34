' Connects the main window's toolbar buttons and menu items to the loaded project. It covers
' transport (play, stop, pause, record, seek), undo and redo, clipboard, selection, adding
' channels with undo records, and the popup windows for recording help, gain, paste-at and VST
' instruments. Many handlers return early when Project is Nothing. The Channel menu is rebuilt on
' each UpdateTracksView event: items tagged "chn:<id>" are removed and re-added in ChannelsOrder
' order, and clicking one parses the tag back into a channel ID. The fields frmRecordHelpObj and
' frmVSTInst are kept between clicks so each of those windows is reused instead of duplicated.
Option Explicit On
Imports System.IO
Imports System.Windows.Forms
Imports AudioEngine
Imports System.Runtime.InteropServices

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pairs a path string with the TreeNodeCollection it belongs to; the constructor only stores
    ''' both values.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential)> _
    Private Structure PathList_Struct
        Dim Path As String
        Dim NodesOBJ As TreeNodeCollection

        Public Sub New(ByVal Path As String, ByVal NodesOBJ As TreeNodeCollection)
            Me.Path = Path
            Me.NodesOBJ = NodesOBJ
        End Sub
    End Structure


    ''' <summary>
    ''' Refreshes the Channel menu: first the enabled state of the add-main item, then the list of
    ''' per-channel entries.
    ''' </summary>
    Private Sub UpdateChannelsMenu()
        ' Find searches nested drop-downs too; if no "mnuAddMain" item exists, indexing element 0
        ' throws and the empty Catch leaves the rest of the rebuild unaffected.
        Try
            Dim ToolStripItems As ToolStripItem() = ChannelToolStripMenuItem.DropDownItems.Find("mnuAddMain", True)
            ToolStripItems(0).Enabled = Project.Audio.CanAddNewMainChannel
        Catch
        End Try

        'Remove channels from menu
        Dim CollDelItems = New Collection
        For Each obj In ChannelToolStripMenuItem.DropDownItems
            If TypeOf obj Is ToolStripMenuItem AndAlso obj.Tag IsNot Nothing Then
                ' Only items whose Tag starts with "chn:" are dynamic channel entries; static
                ' items, with or without tags, stay in the menu.
                If Strings.Left(obj.Tag, 4) = "chn:" Then
                    CollDelItems.Add(obj)
                End If
            End If
        Next
        For Each obj In CollDelItems
            ChannelToolStripMenuItem.DropDownItems.Remove(obj)
        Next

        'Add all channels
        For Each chnID As Long In Project.ChannelsOrder
            Dim Name As String = Project.Util.GetChannelName(chnID)
            Dim OBJ As ToolStripMenuItem = ChannelToolStripMenuItem.DropDownItems.Add(Name, Nothing, AddressOf ChannelItemClicked)
            OBJ.Tag = "chn:" & chnID
        Next
    End Sub

    ''' <summary>
    ''' Strips the 4-character "chn:" prefix to recover the ID: for tag "chn:12", Len is 6,
    ''' Right(chn, 2) gives "12", and CLng gives 12.
    ''' </summary>
    Private Sub ChannelItemClicked(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim chn As String = CStr(CType(Sender, ToolStripMenuItem).Tag)
        Me.TrackEditor.FocusChannel(CLng(Microsoft.VisualBasic.Right(chn, Len(chn) - 4)))
    End Sub

    ''' <summary>
    ''' Track changes can add, remove or rename channels, so both the menu and the selected
    ''' channel's tab are rebuilt.
    ''' </summary>
    Private Sub Project_UpdateTracksView(ByVal Sender As Object) Handles Project.UpdateTracksView
        UpdateChannelsMenu()
        UpdateChannelTab(SelectedChannelID)
    End Sub

    ''' <summary>
    ''' The clicked item's Tag holds the instrument file name that is handed to the VSTi loader.
    ''' </summary>
    Public Sub VSTLoadInstrument_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim FileName As String = CType(sender, ToolStripDropDownItem).Tag
        Project.VSTi.LoadVSTi(FileName)
    End Sub

    Private Sub btnStartIdle_Click(ByVal sender As Object, ByVal e As EventArgs)
        Project.StartIdle()
    End Sub

    ''' <summary>
    ''' Acts as a toggle; stopping goes through btnStop_Click so both the record and play stop
    ''' sequences live in one place.
    ''' </summary>
    Public Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        If Project Is Nothing Then Exit Sub
        If Project.IsPlayingOrRecording Then
            btnStop_Click(Me, Nothing)
        Else
            Project.StartPlayback()
        End If
    End Sub

    ''' <summary>
    ''' Stop and pause are identical except for the flag passed to StopPlayback (False here, True in
    ''' pause).
    ''' </summary>
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        If Project Is Nothing Then Exit Sub

        ' The main bar stays disabled while recording and playback are stopped and idle handling
        ' is re-evaluated, so its buttons can't be clicked mid-sequence.
        Me.mainBar.Enabled = False
        ' Recording is ended before playback is stopped.
        If Project.IsRecording Then Project.StopRecording()
        Project.StopPlayback(False)
        Project.StartStopIdleIfNecessary()
        Me.mainBar.Enabled = True
    End Sub

    Private Sub btnPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPause.Click
        If Project Is Nothing Then Exit Sub

        Me.mainBar.Enabled = False
        If Project.IsRecording Then Project.StopRecording()
        Project.StopPlayback(True)
        Project.StartStopIdleIfNecessary()
        Me.mainBar.Enabled = True
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        frmEAMAbout.ShowDialog(Me)
    End Sub

    Public Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        ' Choosing Cancel in the save-changes prompt aborts the open.
        If SaveFileManager.ShowSaveChangesDialog(Me.Project, True) = MsgBoxResult.Cancel Then Exit Sub

        Dim dResult As DialogResult = OpenFileDialog1.ShowDialog(Me)
        ' The file name is read before the result check but is used only when the dialog returned
        ' OK.
        Dim filename As String = OpenFileDialog1.FileName
        If dResult <> Windows.Forms.DialogResult.OK Then Exit Sub
        LoadProject(filename)
    End Sub

    Private Sub btnUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUndo.Click
        If Project Is Nothing Then Exit Sub
        Project.Undo.DoUndo()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click, mnuSave.Click
        If Project Is Nothing Then Exit Sub
        ' A False result from SaveProject means the save failed; the user only gets a message box
        ' and the project keeps its unsaved state.
        If SaveFileManager.SaveProject(Project, False) = False Then
            MsgBox("Error saving project", MsgBoxStyle.Exclamation, "Error")
            Exit Sub
        End If
    End Sub

    Private Sub NewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewToolStripMenuItem.Click
        If SaveFileManager.ShowSaveChangesDialog(Me.Project, True) = MsgBoxResult.Cancel Then Exit Sub

        ShowNewProjectWindow("")
    End Sub

    Private Sub mnuSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveAs.Click
        If Project Is Nothing Then Exit Sub
        ' During playback, playback is stopped so the dialog can open; during recording
        ' (playing-or-recording but not playing), Save As does nothing.
        If Project.IsPlayingOrRecording Then
            If Project.IsPlaying Then
                Project.StopPlayback(False)
            Else
                Exit Sub
            End If
        End If
        Dim FORMOBJ As New frmSaveAs
        FORMOBJ.Project = Me.Project
        FORMOBJ.ShowDialog(Me)
    End Sub

    Private Sub btnCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCut.Click
        If Project Is Nothing Then Exit Sub
        ' The first argument True means cut (the copy handlers pass False); the second tells the
        ' clipboard whether the editor is in brush mode.
        ProjectClass.Clipboard.Copy(True, TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush)
    End Sub

    Private Sub SetTimeSignatureMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetTimeSignatureMenuItem.Click
        ' InputBox returns an empty string on cancel, which the check below treats like
        ' non-numeric input and ignores.
        Dim NewVal As String = InputBox("New time signature", , "4")
        If NewVal = "" OrElse Not IsNumeric(NewVal) Then Exit Sub
        ' Only the first time-signature entry is changed, and it is given a fresh ID from the
        ' project's IDCounter.
        Project.TimeSignatureList.Item(0).Data(0) = NewVal
        Project.TimeSignatureList.Item(0).ID = CInt(Project.IDCounter)
    End Sub

    Private Sub SetTempoMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetTempoMenuItem.Click
        ' The prompt is pre-filled with the current BPM; the validated string is then assigned to
        ' BPM through implicit conversion.
        Dim NewVal As String = InputBox("New tempo", , CStr(Project.AudioEngine.MidiClock.BPM))
        If NewVal = "" OrElse Not IsNumeric(NewVal) Then Exit Sub
        Project.AudioEngine.MidiClock.BPM = NewVal
    End Sub

    ''' <summary>
    ''' Recording starts only if something is armed: an audio channel with Record set and an input
    ''' device (InputDeviceID not -1), or any MIDI channel with Record set.
    ''' </summary>
    Public Sub btnRecord_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecord.ButtonClick
        If Project Is Nothing Then Exit Sub
        Dim AtLeastOne As Boolean = False
        For Each chn As AudioChannel In Project.AudioChannels
            ' A channel armed with InputDeviceID -1 has no input, so it does not count.
            If chn.Record = True And chn.InputDeviceID <> -1 Then
                AtLeastOne = True : Exit For
            End If
        Next
        If AtLeastOne = False Then
            'loop 2
            For Each chn As MidiChannel In Project.MidiChannels
                If chn.Record = True Then
                    AtLeastOne = True : Exit For
                End If
            Next
        End If

        If AtLeastOne = True Then
            ' A second click while recording calls btnStart_Click, which stops because
            ' IsPlayingOrRecording is True.
            If Project.IsRecording Then
                'it's recording
                frmMainObj.btnStart_Click(Me, Nothing) 'equals to stop
            Else
                'not rec already, start recording
                Project.StartRecording()
                ' Once recording starts, the help window is closed if it is still open.
                If frmRecordHelpObj IsNot Nothing Then frmRecordHelpObj.Close()
            End If
        Else
            'nothing to record
            Beep()
            ' With nothing armed, the existing help window is brought forward if present;
            ' otherwise a new one is created and remembered in frmRecordHelpObj.
            If frmRecordHelpObj IsNot Nothing Then
                frmRecordHelpObj.BringToFront()
            Else
                frmRecordHelpObj = New frmRecordHelp
                frmRecordHelpObj.Show(Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any record mode other than the three listed leaves the tooltip unchanged.
    ''' </summary>
    Private Sub UpdateRecordButtonToolTip()
        Select Case Project.Settings.RecordMode
            Case Project_Settings.RecordModeENUM.Overlap : Me.btnRecord.ToolTipText = "Record (Overlap)"
            Case Project_Settings.RecordModeENUM.PunchIn : Me.btnRecord.ToolTipText = "Record (Punch in)"
            Case Project_Settings.RecordModeENUM.PunchInWithMute : Me.btnRecord.ToolTipText = "Record (Punch in with mute)"
        End Select
    End Sub

    Private Sub OverlapToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OverlapToolStripMenuItem.Click
        If Project Is Nothing Then Exit Sub
        ' The mode can't change during a recording, but the tooltip is refreshed either way, so it
        ' always shows the mode actually in effect.
        If Project.IsRecording = False Then
            Project.Settings.RecordMode = Project_Settings.RecordModeENUM.Overlap
        End If
        UpdateRecordButtonToolTip()
    End Sub

    Private Sub PunchInToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PunchInToolStripMenuItem.Click
        If Project Is Nothing Then Exit Sub
        If Project.IsRecording = False Then
            Project.Settings.RecordMode = Project_Settings.RecordModeENUM.PunchIn
        End If
        UpdateRecordButtonToolTip()
    End Sub

    Private Sub PunchInwithMuteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PunchInwithMuteToolStripMenuItem.Click
        If Project Is Nothing Then Exit Sub
        If Project.IsRecording = False Then
            Project.Settings.RecordMode = Project_Settings.RecordModeENUM.PunchInWithMute
        End If
        UpdateRecordButtonToolTip()
    End Sub

    ''' <summary>
    ''' All three align items share this handler; each item's Tag holds its numeric align value, and
    ''' the check marks are re-synced afterwards.
    ''' </summary>
    Private Sub mnuAlign1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlign1.Click, mnuAlign2.Click, mnuAlign3.Click
        If Project Is Nothing Then Exit Sub
        Dim toolitem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Me.TrackEditor.AlignXValue = CDbl(toolitem.Tag)
        btnAlign_DropDownOpening(Me, Nothing)
    End Sub

    Private Sub btnAlign_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAlign.DropDownOpening
        If Project Is Nothing Then Exit Sub
        Dim toolitem As ToolStripMenuItem
        ' Checks the item whose Tag equals the editor's current AlignXValue and unchecks the other
        ' tagged items; untagged items keep their state.
        For Each toolitem In btnAlign.DropDownItems
            If toolitem.Tag IsNot Nothing Then
                If CDbl(toolitem.Tag) = Me.TrackEditor.AlignXValue Then
                    toolitem.Checked = True
                Else
                    toolitem.Checked = False
                End If
            End If
        Next
    End Sub

    Private Sub mnuUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUndo.Click
        Project.Undo.DoUndo()
    End Sub

    Private Sub mnuRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRedo.Click
        Project.Undo.DoRedo()
    End Sub

    Private Sub mnuCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCut.Click
        ProjectClass.Clipboard.Copy(True, TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush)
    End Sub

    Private Sub mnuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopy.Click
        ProjectClass.Clipboard.Copy(False, TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush)
    End Sub

    Private Sub mnuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPaste.Click
        ' Passing a non-null sender asks btnPaste_Click to paste directly at the cursor when
        ' possible.
        btnPaste_Click(New Object, Nothing)
    End Sub

    Private Sub mnuPasteAt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPasteAt.Click
        ' A Nothing sender skips the direct paste, so the paste-at dialog always opens.
        btnPaste_Click(Nothing, Nothing)
    End Sub

    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        TrackEditor.DeleteSelectedEvents(-1)
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If Project Is Nothing Then Exit Sub
        ' Steps 5 units back from the cursor; no lower bound is applied here, so a position of 3
        ' is passed to Seek as -2.
        Project.Seek(Project.Cursor.Position - 5)
    End Sub

    Private Sub btnForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnForward.Click
        If Project Is Nothing Then Exit Sub
        Project.Seek(Project.Cursor.Position + 5)
    End Sub

    Private Sub btnGoToEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGoToEnd.Click
        If Project Is Nothing Then Exit Sub
        ' Seeks to the end, using the project length as the target position.
        Project.Seek(Project.Util.GetProjectLength)
    End Sub

    ''' <summary>
    ''' Runs when any channel's solo or mute changes; it scans every audio and MIDI channel to
    ''' decide the colours of the clear-solo and clear-mute buttons.
    ''' </summary>
    Private Sub ProjectChannelEvents_ChannelSoloMuteChanged() Handles ProjectChannelEvents.ChannelSoloMuteChanged
        'update solo button
        Dim IsSoloed As Boolean = False : Dim IsMuted As Boolean = False
        For Each chn As AudioChannel In Project.AudioChannels
            If chn.Solo = True Then IsSoloed = True
            If chn.Mute = True Then IsMuted = True
        Next
        For Each chn As MidiChannel In Project.MidiChannels
            If chn.Solo = True Then IsSoloed = True
            If chn.Mute = True Then IsMuted = True
        Next
        ' A green clear-solo button means at least one channel is soloed; a gold clear-mute button
        ' means at least one is muted; transparent means none.
        If IsSoloed = True Then
            Me.btnClearSolo.BackColor = Color.DarkSeaGreen
        Else
            Me.btnClearSolo.BackColor = Color.Transparent
        End If
        If IsMuted = True Then
            Me.btnClearMute.BackColor = Color.Gold
        Else
            Me.btnClearMute.BackColor = Color.Transparent
        End If

        'update channel selected
        Dim selChannel As AudioChannel = Project.AudioChannel(SelectedChannelID)
        If selChannel IsNot Nothing Then UpdateChannelTab_Properties(selChannel)
    End Sub

    ''' <summary>
    ''' Records the creation of a channel as one undo step: the caption becomes e.g. "add channel",
    ''' and a ChannelAdded state snapshots the project for that ID.
    ''' </summary>
    Private Sub utilAddNewChannelUndo(ByVal NewChannelID As Long, ByVal UndoCaption As String)
        Dim UndoOBJ As New UndoClass("add " & UndoCaption, NewChannelID, UndoState.UndoStateTypeENUM.Track, 0)

        Dim ChannelAdded As New UndoState.ChannelAdded
        ChannelAdded.ChannelID = NewChannelID
        ChannelAdded.UndoType = UndoState.UndoStateTypeENUM.Track
        ' The snapshot reads the channel from the project by ID, so callers create the channel
        ' before calling this helper.
        ChannelAdded.SaveState(Me.Project, NewChannelID)

        UndoOBJ.States.Add(ChannelAdded)

        Me.Project.Undo.AddUndo(UndoOBJ)
    End Sub

    ''' <summary>
    ''' Adding an audio track and adding a recording channel do the same thing.
    ''' </summary>
    Private Sub mnuAddAudioChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddAudioChannel.Click, mnuAddRecordingChannel.Click
        Dim NewChannelID As Long = Project.Edit.Track.AddNewAudioTrack()
        utilAddNewChannelUndo(NewChannelID, "channel")
        ' After each add, main channels are moved back to the end of the track order; every add
        ' handler below follows the same create, record-undo, reorder sequence.
        Project.Edit.Track.PutMainsAtLast()
    End Sub

    Private Sub mnuAddAuxiliar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddAuxiliar.Click
        Dim NewChannelID As Long = Project.Edit.Track.AddNewAuxiliar()
        utilAddNewChannelUndo(NewChannelID, "auxiliar")
        Project.Edit.Track.PutMainsAtLast()
    End Sub

    Private Sub mnuAddMusicChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddMusicChannel.Click
        Dim NewChannelID As Long = Project.Edit.Track.AddNewMusicTrack()
        utilAddNewChannelUndo(NewChannelID, "music channel")
        Project.Edit.Track.PutMainsAtLast()
    End Sub

    Private Sub mnuAddSubGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddSubGroup.Click
        Dim NewChannelID As Long = Project.Edit.Track.AddNewSubGroup()
        utilAddNewChannelUndo(NewChannelID, "subgroup")
        Project.Edit.Track.PutMainsAtLast()
    End Sub

    Private Sub mnuAddMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddMain.Click
        ' New mains are refused once every output already has a main fader.
        If Project.Audio.CanAddNewMainChannel = False Then
            MsgBox("All outputs already have main faders assigned to them", MsgBoxStyle.OkOnly, "Easy audio mixer")
            Exit Sub
        End If
        Dim NewChannelID As Long = Project.Edit.Track.AddNewMain()
        utilAddNewChannelUndo(NewChannelID, "main")
        Project.Edit.Track.PutMainsAtLast()
    End Sub

    Private Sub mnuAddMidiChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddMidiChannel.Click
        Dim NewChannelID As Long = Project.Edit.Track.AddNewMidiTrack()
        utilAddNewChannelUndo(NewChannelID, "midi")
        Project.Edit.Track.PutMainsAtLast()
    End Sub

    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        If Project Is Nothing Then Exit Sub
        ProjectClass.Clipboard.Copy(False, TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush)
    End Sub

    Public Sub btnRewind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRewind.Click
        If Project Is Nothing Then Exit Sub
        Project.Seek(0)
    End Sub

    Private Sub btnRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRedo.Click
        If Project Is Nothing Then Exit Sub
        Project.Undo.DoRedo()
    End Sub

    Public Sub btnPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaste.Click
        If Project Is Nothing Then Exit Sub

        ' A non-null sender tries a direct paste at the cursor; if PrepareToPaste fails for the
        ' first selected channel, or the sender is Nothing, the paste-at dialog opens instead.
        If sender IsNot Nothing AndAlso ProjectClass.Clipboard.PrepareToPaste(Project.FirstSelectedChannel) = True Then
            ProjectClass.Clipboard.PasteAt(Project.Cursor.Position, Me, False)
            ' Pasting can move the project's end, so listeners are told the length may have
            ' changed on both paths.
            Project.RaiseEvent_ProjectLengthChanged(Me)
        Else
            Dim StartChannel As Long = Project.FirstSelectedChannel
            ' With no channel selected (-1), the dialog starts at the first channel in order; if
            ' the project has no channels, it stays -1.
            If StartChannel = -1 AndAlso Project.ChannelsOrder.Count > 0 Then StartChannel = Project.ChannelsOrder.Item(0)
            Dim FORMOBJ As New frmPasteAt
            FORMOBJ.StartChannelID = StartChannel
            FORMOBJ.Project = Me.Project
            FORMOBJ.ShowDialog(Me)
            Project.RaiseEvent_ProjectLengthChanged(Me)
        End If
    End Sub

    ''' <summary>
    ''' Clears mute on every audio and MIDI channel.
    ''' </summary>
    Private Sub btnClearMute_Click(sender As System.Object, e As System.EventArgs) Handles btnClearMute.Click
        If Project Is Nothing Then Exit Sub
        For Each chn As AudioChannel In Project.AudioChannels
            chn.Mute = False
        Next
        For Each chn As MidiChannel In Project.MidiChannels
            chn.Mute = False
        Next
    End Sub

    ''' <summary>
    ''' Clears solo on every audio and MIDI channel.
    ''' </summary>
    Private Sub btnClearSolo_Click(sender As System.Object, e As System.EventArgs) Handles btnClearSolo.Click
        If Project Is Nothing Then Exit Sub
        For Each chn As AudioChannel In Project.AudioChannels
            chn.Solo = False
        Next
        For Each chn As MidiChannel In Project.MidiChannels
            chn.Solo = False
        Next
    End Sub

    Private Sub btnDelete_Click(sender As System.Object, e As System.EventArgs) Handles btnDelete.Click
        If Me.TrackEditor IsNot Nothing Then
            ' Simulates the Delete key into the editor's key handler, so the button and the
            ' keyboard shortcut run the same code.
            Dim ev As New KeyEventArgs(Keys.Delete)
            TrackEditor.frmTrackEditor_KeyDown(Nothing, ev)
        End If
    End Sub

    Private Sub btnSplit_Click(sender As System.Object, e As System.EventArgs) Handles btnSplit.Click
        If Me.TrackEditor IsNot Nothing Then
            ' Simulates the S key, the editor's split shortcut, in the same way.
            Dim ev As New KeyEventArgs(Keys.S)
            TrackEditor.frmTrackEditor_KeyDown(Nothing, ev)
        End If
    End Sub

    Private Sub btnClipGain_Click(sender As System.Object, e As System.EventArgs) Handles btnClipGain.Click
        If Me.TrackEditor IsNot Nothing Then
            ' Only one gain popup is kept: any open one is closed before a new one is created.
            If Application.OpenForms.OfType(Of frmGainSelect)().Any Then
                Application.OpenForms.OfType(Of frmGainSelect).First.Close()
            End If
            Dim FormOBJ = New frmGainSelect
            AddHandler FormOBJ.GainChanged, AddressOf frmGainSelect_GainChanged
            FormOBJ.Show(Me)
            ' The popup is placed at the mouse position after Show, so the location applies to the
            ' visible form.
            FormOBJ.Left = Cursor.Position.X
            FormOBJ.Top = Cursor.Position.Y
        End If
    End Sub

    ''' <summary>
    ''' Each gain chosen in the popup is applied to the track editor's events.
    ''' </summary>
    Private Sub frmGainSelect_GainChanged(ByVal newGain As Double)
        If Me.TrackEditor IsNot Nothing Then
            TrackEditor.ChangeEventsGain(newGain)
        End If
    End Sub

    ''' <summary>
    ''' Clears every kind of selection: the brush selection, each channel's event selection and each
    ''' automation lane's selection, for both audio and MIDI channels.
    ''' </summary>
    Public Sub mnuSelectNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSelectNone.Click
        If Project Is Nothing Then Exit Sub
        TrackEditor.ClearBrushSelection()
        Dim OBJ As Object
        For Each OBJ In Project.Channels
            Dim Automation As List(Of AudioEngine.AutomationClass)
            If TypeOf OBJ Is AudioChannel Then
                With CType(OBJ, AudioChannel)
                    .AudioEngineEvents.ClearSelection()
                    Automation = .Automation
                End With
            ElseIf TypeOf OBJ Is MidiChannel Then
                With CType(OBJ, MidiChannel)
                    .AudioEngineEvents.ClearSelection()
                    Automation = .Automation
                End With
            End If
            For Each Auto As AudioEngine.AutomationClass In Automation
                Auto.ClearSelection()
            Next
        Next

        ' A single view refresh follows all the clearing instead of one per channel.
        Project.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub

    Private Sub mnuSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSelectAll.Click
        If Project Is Nothing Then Exit Sub
        Dim projLen As Double = Project.Util.GetProjectLength
        ' The end bound is the project length plus 10, so the range reaches past the last event; a
        ' 120-unit project selects up to 130.
        frmSelectFrom.SelectArea(Project, -1, projLen + 10)
        Project.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub

    Private Sub mnuSelectFromTo_Click(sender As System.Object, e As System.EventArgs) Handles mnuSelectFromTo.Click
        If Project Is Nothing Then Exit Sub
        Dim FormOBJ As New frmSelectFrom
        FormOBJ.Project = Project
        FormOBJ.TrackEditor = TrackEditor
        FormOBJ.ShowDialog(Me)
    End Sub

    Private Sub mnuViewCurrentVstI_Click(sender As System.Object, e As System.EventArgs) Handles mnuViewCurrentVstI.Click
        If Project Is Nothing Then Exit Sub
        ' Only one VST instrument window exists at a time: it is created once and focused on later
        ' clicks until its FormClosed handler clears the reference.
        If frmVSTInst Is Nothing = True Then
            frmVSTInst = New frmVSTinstruments
            frmVSTInst.Show(Me)
            frmVSTInst.SetProject(Project)
        Else
            ' Focus is wrapped in Try because the stored window may already be disposed before
            ' FormClosed has reset the field.
            Try
                frmVSTInst.Focus()
            Catch ex As Exception
                'object already cleaned up?
            End Try
        End If
    End Sub

    Private Sub frmVSTInst_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles frmVSTInst.FormClosed
        ' Resetting the field lets the next menu click create a fresh window.
        frmVSTInst = Nothing
    End Sub

    ''' <summary>
    ''' Both dragging and programmatic value changes run the same voice-removal update.
    ''' </summary>
    Private Sub TrkBarVoiceRemoval_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrkBarVoiceRemoval.Scroll, _
    TrkBarVoiceRemoval.ValueChanged
        TrkBarVoiceRemoval_Scroll()
    End Sub

    ''' <summary>
    ''' An event shown on the music tab, positioned by beat.
    ''' </summary>
    Public Class MusicTabEvent
        Implements IComparable(Of MusicTabEvent)

        Public BeatPos As Double
        Public Title As String
        Public ID As Long

        'related objs
        Public ChannelID As Long 'used by some event types 
        Public Selected As Boolean

        ''' <summary>
        ''' Orders events by BeatPos only: 2.0 against 3.5 gives -1, and equal positions give 0, so
        ''' sorting does not keep any particular order among events on the same beat.
        ''' </summary>
        Public Function CompareTo(ByVal other As MusicTabEvent) As Integer Implements System.IComparable(Of frmMain.MusicTabEvent).CompareTo
            If Me.BeatPos < other.BeatPos Then
                Return -1
            ElseIf Me.BeatPos > other.BeatPos Then
                Return 1
            Else
                Return 0
            End If
        End Function
    End Class

    ''' <summary>
    ''' Per-item state for an effects menu: mouse coordinates, the item's rectangle, a hover flag,
    ''' an effect ID, and a hash code supplied when the item is created.
    ''' </summary>
    Private Class FxMenuItemInfo
        Public MouseX As Integer
        Public MouseY As Integer
        Public wHashCode As Integer
        Public Rect As Rectangle
        Public MouseOver As Boolean
        Public fxID As Long

        Public Sub New(ByVal HashCode As Integer)
            wHashCode = HashCode
        End Sub
    End Class

End Class
