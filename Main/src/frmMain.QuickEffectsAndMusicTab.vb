' Connects the main form's quick-effect controls, insert context menu, music tab and project
' events to the selected channel. A button's Tag becomes a preset path under the quick-effect
' presets folder, which `EffectTemplateClass.EAM_LoadSingleEffect` loads. In the other direction,
' a channel's `gf:` inserts are compared with those preset files to pick the matching button.
' `UpdateMusicTab` rebuilds the music list from every music channel. It sets
' `MusicEventsView1.Tag` while it works so the selection handler does not push half-built state
' back to the track editor. `pvAddAudioFile` saves undo snapshots before it moves later events and
' automation, then inserts the new audio event.
Imports System.Math
Imports System.IO
Imports AudioEngine
Imports Main.GFEffectPanel
Imports DirectShowLib

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "gf effects (Quick menu)"


    ''' <summary>
    ''' Sets the noise gate radio buttons to match the channel's `gf:Noise Gate` insert. It tries
    ''' each button in `GroupBox1` whose Tag names a preset file and checks the first one whose file
    ''' compares Identical. `NoiseGateButton5` is the fallback when the insert matches no file, and
    ''' `NoiseGateButton1` is used when there is no insert at all.
    ''' </summary>
    Private Sub EAM_NoiseGate_Setting(ByVal wChn As AudioChannel)
        If Project Is Nothing Then Exit Sub

        Dim PresetFolder As String = GetAbsolutePath(GlobalSettings.EAM_QuickEffectPresetsPATH, False)
        Dim EffectNameToFind As String = "gf:Noise Gate"


        Dim FoundEffect As VSTFx = wChn.util_GetVSTByName(EffectNameToFind)


        If FoundEffect IsNot Nothing Then
            Dim CompareResult As VSTFx.ComparePrograms_Result
            Dim gEffectName As String


            Dim MatchFound As Boolean = False

            For Each ctr As Control In GroupBox1.Controls
                If TypeOf ctr Is RadioButton Then
                    gEffectName = PresetFolder
                    gEffectName &= "\g.f. Noise Gate\" & ctr.Tag

                    ' Empty tags and tags containing a colon, such as `:custom:`, have no preset
                    ' file behind them, so they are never compared.
                    If ctr.Tag <> "" AndAlso Not CStr(ctr.Tag).Contains(":") Then
                        ' Only an Identical result counts as a match. Any other comparison result
                        ' moves on to the next button.
                        CompareResult = FoundEffect.ComparePrograms(gEffectName, 0.1)

                        If CompareResult = VSTFx.ComparePrograms_Result.Identical Then
                            ' Setting `Checked` in code raises `CheckedChanged` but not `Click`,
                            ' so this does not re-enter `NoiseGateButton_Click` and reload the
                            ' preset.
                            CType(ctr, RadioButton).Checked = True
                            ' MatchFound becomes True when a preset matched, so the fallback below is
                            ' skipped.
                            MatchFound = True
                            Exit For
                        End If
                    End If
                End If

            Next

            If MatchFound = False Then
                ' The channel has a noise gate, but its settings fit none of the preset files.
                NoiseGateButton5.Checked = True

            End If


        Else
            ' Reached only when the channel has no `gf:Noise Gate` insert.
            NoiseGateButton1.Checked = True
        End If


    End Sub

    ''' <summary>
    ''' Does the same matching for every quick-effect panel. The panel Tag names both the insert
    ''' (`gf:` plus Tag) and the preset folder (`g.f. ` plus Tag). Presets `1.preset` to `3.preset`
    ''' map to button indexes 0 to 2, so a match on i = 2 selects index 1. Index 3 means the insert
    ''' is present but matches none of the presets, and -1 means the insert is absent.
    ''' </summary>
    Private Sub EAM_UpdateQuickEffects_Panel(ByVal wChn As AudioChannel)
        If Project Is Nothing Then Exit Sub

        Dim PresetFolder As String = GetAbsolutePath(GlobalSettings.EAM_QuickEffectPresetsPATH, False)

        ' The loop casts each child of `PanelEamEffects`, so every control placed there must be a
        ' `GFEffectPanel`.
        For Each gfPanel As GFEffectPanel In PanelEamEffects.Controls
            Dim EffectNameToFind As String = "gf:" & gfPanel.Tag

            Dim FoundEffect As VSTFx = wChn.util_GetVSTByName(EffectNameToFind)

            If FoundEffect IsNot Nothing Then
                Dim CompareResult As VSTFx.ComparePrograms_Result
                Dim EffectName As String
                Dim MatchFound As Boolean = False
                For i As Integer = 1 To 3
                    EffectName = PresetFolder
                    EffectName &= "\g.f. " & gfPanel.Tag & "\" & CStr(i) & ".preset"
                    CompareResult = FoundEffect.ComparePrograms(EffectName, 0.1)


                    If CompareResult = VSTFx.ComparePrograms_Result.Identical Then
                        gfPanel.SelectedButtonIndex = i - 1
                        MatchFound = True
                        Exit For
                    End If
                Next

                ' MatchFound is True only after a match, so reaching here with False means none of
                ' the three presets fit.
                If MatchFound = False Then
                    gfPanel.SelectedButtonIndex = 3
                End If

            Else
                gfPanel.SelectedButtonIndex = -1
            End If

        Next

    End Sub

    ''' <summary>
    ''' Builds a drop-down listing every insert on the selected channel. Each item gets `MouseMove`,
    ''' `Click` and `Paint` handlers and an `FxMenuItemInfo` Tag holding the insert's `ObjectID`.
    ''' These pieces let one item either open the insert's editor or remove the insert. A channel
    ''' with no inserts shows no menu.
    ''' </summary>
    Private Sub fxViewActive_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles fxViewActive.LinkClicked
        If Project Is Nothing Then Exit Sub

        Dim doOBJ As Object = Project.Channel(SelectedChannelID)

        If TypeOf doOBJ Is AudioChannel Then
            Dim wChn As AudioChannel = CType(doOBJ, AudioChannel)
            Dim vstCount As Integer = wChn.AudioEngineChannel.FXList.Count

            If vstCount = 0 Then Exit Sub


            ' Items from the previous opening are dropped so the list reflects the current FX list
            ' only.
            fxContextMenu.Items.Clear()


            For Each vst As VSTFx In wChn.AudioEngineChannel.FXList
                Dim mContextMenuStripItem As System.Windows.Forms.ToolStripMenuItem

                mContextMenuStripItem = CType(fxContextMenu.Items.Add(vst.DisplayName), ToolStripMenuItem)
                AddHandler mContextMenuStripItem.MouseMove, AddressOf FxViewMenuToolStripMenuItem_MouseMove
                AddHandler mContextMenuStripItem.Click, AddressOf FxViewMenuToolStripMenuItem_Click
                AddHandler mContextMenuStripItem.Paint, AddressOf FxViewMenuToolStripMenuItem_Paint

                Dim pluginInfo As FxMenuItemInfo

                pluginInfo = New FxMenuItemInfo(mContextMenuStripItem.GetHashCode)
                pluginInfo.fxID = vst.ObjectID

                ' The three handlers read this Tag back, so every item in `fxContextMenu` must
                ' carry an `FxMenuItemInfo`.
                mContextMenuStripItem.Tag = pluginInfo

            Next

            ' Opens just under the link: 4 px in from its left edge and 2 px below its bottom.
            fxContextMenu.Show(fxViewActive, New Point(4, fxViewActive.Height + 2))

        End If
    End Sub


    ''' <summary>
    ''' Decides what a click means by reading the hover flag that `MouseMove` keeps. A click on the
    ''' drawn "X" removes the insert; a click anywhere else on the item opens the insert's GUI.
    ''' </summary>
    Private Sub FxViewMenuToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FxViewMenuToolStripMenuItem.Click
        Dim mnuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        Dim pluginInfo As FxMenuItemInfo = CType(mnuItem.Tag, FxMenuItemInfo)

        Dim wChn As AudioChannel = CType(Project.Channel(SelectedChannelID), AudioChannel)

        If wChn Is Nothing Then Exit Sub

        ' `MouseOver` is True only while the pointer is inside the "X" rectangle recorded by the
        ' Paint handler.
        If pluginInfo.MouseOver Then
            wChn.RemoveInsert(pluginInfo.fxID)
        Else
            wChn.ShowInsertGUI(pluginInfo.fxID)
        End If


    End Sub

    ''' <summary>
    ''' Hit-tests the pointer against the "X" rectangle that the Paint handler stored. `Rect` stays
    ''' empty until the item has been painted once, so there is no hover before that. The menu is
    ''' only invalidated when the hover state actually changes, which avoids a redraw on every mouse
    ''' move.
    ''' </summary>
    Private Sub FxViewMenuToolStripMenuItem_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FxViewMenuToolStripMenuItem.MouseMove, ToolStripMenuItem9.MouseMove
        Dim mnuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        Dim pluginInfo As FxMenuItemInfo = CType(mnuItem.Tag, FxMenuItemInfo)

        If Not pluginInfo.Rect.IsEmpty Then
            If pluginInfo.Rect.Contains(e.X, e.Y) Then
                If Not pluginInfo.MouseOver Then
                    ' Clears the flag on every item first, so at most one item is marked as
                    ' hovered when the pointer enters this one.
                    For Each mnu As ToolStripMenuItem In fxContextMenu.Items
                        CType(mnu.Tag, FxMenuItemInfo).MouseOver = False
                    Next

                    pluginInfo.MouseOver = True
                    fxContextMenu.Invalidate()
                End If
            ElseIf pluginInfo.MouseOver Then
                pluginInfo.MouseOver = False
                fxContextMenu.Invalidate()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws a blue "X" near the right edge of each item, underlined while hovered. The first paint
    ''' also records where it was drawn, for hit-testing.
    ''' </summary>
    Private Sub FxViewMenuToolStripMenuItem_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles FxViewMenuToolStripMenuItem.Paint, ToolStripMenuItem9.Paint
        Dim wFont As Font = fxContextMenu.Font
        Dim mnuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        Dim pluginInfo As FxMenuItemInfo = CType(mnuItem.Tag, FxMenuItemInfo)


        With e.Graphics
            Dim Caption As String = "X"
            Dim Size As SizeF = .MeasureString(Caption, wFont)
            Dim menuHeight As Integer = mnuItem.ContentRectangle.Height
            ' Right-aligns with a 4 px margin. For example, a content width of 100 and a measured
            ' "X" width of 10 give x = 86.
            Dim x As Integer = CInt(mnuItem.ContentRectangle.Width - Size.Width - 4)
            ' Centres vertically and adds 1. A height of 22 and a text height of 15 give 11 - 7.5
            ' + 1 = 4.5, which `CInt` rounds to even, giving 4.
            Dim y As Integer = CInt(menuHeight / 2 - Size.Height / 2 + 1)

            If pluginInfo.MouseOver Then
                wFont = New Font(wFont, FontStyle.Underline)
            End If


            .DrawString(Caption, wFont, Brushes.Blue, x, y)
            ' Only the underlined copy created just above is disposed; the menu's own font is left
            ' alone.
            If wFont IsNot fxContextMenu.Font Then wFont.Dispose()

            ' The rectangle is captured only once, on the first paint, and is not recomputed on
            ' later paints.
            If pluginInfo.Rect.IsEmpty Then
                With pluginInfo
                    .Rect.Height = CInt(Size.Height)
                    .Rect.Width = CInt(Size.Width)
                    .Rect.X = x
                    .Rect.Y = y
                End With
            End If
        End With


    End Sub

    ''' <summary>
    ''' Makes `btnRecReady` blink by switching between Transparent and LightPink on each tick, so
    ''' one full blink takes two timer intervals. This happens only while the button is enabled and
    ''' has a non-empty Tag. Otherwise the colour is forced back to Transparent.
    ''' </summary>
    Private Sub TimerRecReadyActive_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRecReadyActive.Tick
        If btnRecReady.Enabled AndAlso btnRecReady.Tag <> "" Then
            If btnRecReady.Tag <> "" Then
                If btnRecReady.BackColor <> Color.Transparent Then
                    btnRecReady.BackColor = Color.Transparent
                Else
                    btnRecReady.BackColor = Color.LightPink
                End If
            End If

        Else
            If btnRecReady.BackColor <> Color.Transparent Then
                btnRecReady.BackColor = Color.Transparent
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles record arming on the selected audio channel. Music channels are ignored.
    ''' </summary>
    Private Sub btnRecReady_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecReady.Click
        If Project Is Nothing Then Exit Sub

        Dim doOBJ As Object = Project.Channel(SelectedChannelID)

        If TypeOf doOBJ Is AudioChannel Then
            Dim wChn As AudioChannel = CType(doOBJ, AudioChannel)

            If wChn.IsMusicChannel = False Then
                wChn.Record = Not wChn.Record
            End If
        End If


    End Sub

    ''' <summary>
    ''' Applies the EQ preset named by the clicked button's Tag to the selected channel. An empty
    ''' Tag removes the Graphic EQ insert. `:custom:` sets the custom-preset flag. Any other Tag is
    ''' a file under the `g.f. Graphic EQ` presets folder.
    ''' </summary>
    Private Sub EQButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EQButton7.Click, EQButton6.Click, EQButton5.Click, EQButton4.Click, EQButton3.Click, EQButton2.Click, EQButton1.Click
        If Project Is Nothing Then Exit Sub

        Dim doOBJ As Object = Project.Channel(SelectedChannelID)

        If TypeOf doOBJ Is AudioChannel Then
            Dim undo As UndoClass
            Dim undoState As Main.UndoState.FxListPlusVSTData

            undo = New UndoClass("Change EQ settings", SelectedChannelID, Main.UndoState.UndoStateTypeENUM.FxList, 0)
            undoState = New Main.UndoState.FxListPlusVSTData
            undoState.ChannelID = SelectedChannelID
            undoState.UndoFolder = Project.Paths.UndoPath
            undoState.UndoType = Main.UndoState.UndoStateTypeENUM.FxList
            ' The FX list is snapshotted before anything changes, so undo restores the previous
            ' chain. The undo entry is recorded whether or not the load below succeeds.
            undoState.SaveState(Project, SelectedChannelID)
            undo.States.Add(undoState)
            Project.Undo.AddUndo(undo)

            Dim wChn As AudioChannel = CType(doOBJ, AudioChannel)

            Dim fx_EAM_Name As String = CStr(CType(sender, RadioButton).Tag)
            Dim fx_Name As String

            If fx_EAM_Name = "" Then
                'Remove effect
                wChn.Util_RemoveVSTofType("gf:Graphic EQ")
            Else
                Dim CustomPreset As Boolean

                ' For `:custom:`, the path is still built from the Tag; the only difference is the
                ' flag passed to the loader.
                If fx_EAM_Name = ":custom:" Then
                    CustomPreset = True
                End If

                fx_Name = GetAbsolutePath(GlobalSettings.EAM_QuickEffectPresetsPATH, False)
                fx_Name &= "\g.f. Graphic EQ\" & fx_EAM_Name

                Dim Result As Boolean
                ' The loader gets the plugin name and the full preset path, and its False result
                ' is the only failure signal checked here.
                Result = EffectTemplateClass.EAM_LoadSingleEffect(Project, SelectedChannelID, "gf\Graphic EQ", fx_Name, CustomPreset, Me)

                If Result = False Then
                    MsgBox("Error loading effect", , "Easy audio mixer")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as EQButton_Click, but for the noise gate presets.
    ''' </summary>
    Private Sub NoiseGateButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles NoiseGateButton1.Click, NoiseGateButton2.Click, NoiseGateButton3.Click, NoiseGateButton4.Click, NoiseGateButton5.Click
        If Project Is Nothing Then Exit Sub

        Dim doOBJ As Object = Project.Channel(SelectedChannelID)

        If TypeOf doOBJ Is AudioChannel Then
            Dim undo As UndoClass
            Dim undoState As Main.UndoState.FxListPlusVSTData

            undo = New UndoClass("Change Noise gate settings", SelectedChannelID, Main.UndoState.UndoStateTypeENUM.FxList, 0)
            undoState = New Main.UndoState.FxListPlusVSTData
            undoState.ChannelID = SelectedChannelID
            undoState.UndoFolder = Project.Paths.UndoPath
            undoState.UndoType = Main.UndoState.UndoStateTypeENUM.FxList
            undoState.SaveState(Project, SelectedChannelID)
            undo.States.Add(undoState)
            Project.Undo.AddUndo(undo)

            Dim wChn As AudioChannel = CType(doOBJ, AudioChannel)

            Dim fx_EAM_Name As String = CStr(CType(sender, RadioButton).Tag)
            Dim fx_Name As String

            If fx_EAM_Name = "" Then
                'Remove effect
                wChn.Util_RemoveVSTofType("gf:Noise Gate")
            Else
                Dim CustomPreset As Boolean

                If fx_EAM_Name = ":custom:" Then
                    CustomPreset = True
                End If

                fx_Name = GetAbsolutePath(GlobalSettings.EAM_QuickEffectPresetsPATH, False)
                ' The preset folder here is `g.f. Noise Gate`, which is the same folder
                ' `EAM_NoiseGate_Setting` compares against.
                fx_Name &= "\g.f. Noise Gate\" & fx_EAM_Name

                Dim Result As Boolean
                Result = EffectTemplateClass.EAM_LoadSingleEffect(Project, SelectedChannelID, "gf\Noise Gate", fx_Name, CustomPreset, Me)

                If Result = False Then
                    MsgBox("Error loading effect", , "Easy audio mixer")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Imports a MIDI file from a fixed path and copies its tempo events onto the engine's MIDI
    ''' clock. It then creates one new MIDI track for each of the 16 MIDI channels, fed by that
    ''' channel's events.
    ''' </summary>
    Private Sub btnLoadMidiTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim AE As AudioEngine.AE = Project.AudioEngine

        Dim MidiFileImport As New MidiFileImport

        If MidiFileImport.ImportFile("D:\Temp\Midi\Simple midi file.mid") = False Then
            MsgBox("Error loading midi file")
        Else

            AE.MidiClock.TempoEvents = MidiFileImport.Tempo


            ' Runs over indexes 0 to 15, the 16 MIDI channels. Each index is both the source
            ' channel in the import and the track's output channel.
            For i As Integer = 0 To 15
                Dim newTrackID As Long = Project.Edit.Track.AddNewMidiTrack
                Dim wTrack As MidiChannel = Project.MidiChannel(newTrackID)
                Dim wMidiEvents As New MidiEventsData(MidiFileImport.Channels(i))

                ' Every track's events share the engine's clock, so the imported tempo events
                ' apply to all of them.
                wMidiEvents.MidiClock = AE.MidiClock

                Dim wChannel As AudioEngine.MidiChannel = wTrack.AudioEngineChannel

                wChannel.Inputs.Clear()
                wChannel.Inputs.Add(wMidiEvents)
                wChannel.OutputChannel = i

                wMidiEvents.Debug_IDString = "Midi channel " & i

                wTrack.AudioEngineChannel = wChannel
                wTrack.AudioEngineEvents = wMidiEvents
            Next

            ' Raised once after all tracks exist, so the views and the project length refresh a
            ' single time.
            Project.RaiseEvent_ProjectLengthChanged(Me)
            Project.RaiseEvent_UpdateTracksView(Me)

        End If
    End Sub

    Private Sub CrashTestButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CrashTestButton.Click
        frmAddAudioFile.Project = Project
        frmAddAudioFile.Show(Me)

    End Sub

    'Music tab
    Private Sub UpdateMusicTab()
        ' A non-Nothing Tag marks a rebuild in progress. `ItemSelectionChanged` fires during
        ' `Clear` and when `Selected` is set below, and the Tag tells it not to forward those
        ' changes to the track editor.
        MusicEventsView1.Tag = 1
        MusicEventsView1.Items.Clear()


        Dim mList As New List(Of MusicTabEvent)

        ' Gathers events only from channels flagged as music channels, and from every such
        ' channel.
        For Each wChn As AudioChannel In Project.AudioChannels
            If wChn.IsMusicChannel Then
                For Each wEvent As AudioEngine.WaveEventClass In wChn.AudioEngineEvents.EventsList
                    Dim info As New MusicTabEvent

                    info.BeatPos = wEvent.BeatPos
                    info.ID = wEvent.ID
                    info.ChannelID = wChn.ID
                    info.Title = wEvent.Title
                    info.Selected = wEvent.Selected


                    mList.Add(info)
                Next
            End If
        Next

        If mList.Count = 0 Then Exit Sub

        ' Uses the default comparer, so the list order comes from `MusicTabEvent`'s own
        ' comparison.
        mList.Sort()

        Dim i As Integer
        ' The upper bound is Count - 1, so the array holds exactly one item per event and
        ' everything is added to the view in one call.
        Dim wItems(mList.Count - 1) As ListViewItem

        i = 0
        For Each info As MusicTabEvent In mList
            ' The first column is the event's position as a minutes/seconds caption, the second is
            ' its title, and the Tag keeps the whole record for the activate and selection
            ' handlers.
            wItems(i) = New ListViewItem(GetMinutesSecsCaption(info.BeatPos, False, False))
            wItems(i).SubItems.Add(info.Title)
            wItems(i).Tag = info

            ' Copies the editor's selection into the list. Forwarding is suppressed because Tag is
            ' still set.
            wItems(i).Selected = info.Selected

            i = i + 1
        Next

        MusicEventsView1.Items.AddRange(wItems)

        ' Clearing the Tag turns selection forwarding back on once the list is complete.
        MusicEventsView1.Tag = Nothing
    End Sub

    ''' <summary>
    ''' Jumps to the activated event by scrolling the editor and moving the playback cursor to its
    ''' beat. This is done only when nothing is playing or recording and the scroll bar is enabled.
    ''' </summary>
    Private Sub MusicEventsView1_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MusicEventsView1.ItemActivate
        If Project Is Nothing Then Exit Sub

        Dim musicInfo As MusicTabEvent = CType(MusicEventsView1.SelectedItems(0).Tag, MusicTabEvent)


        If musicInfo IsNot Nothing Then
            If Project.IsPlayingOrRecording = False Then
                If TrackEditor.HScrollBar1.Enabled Then
                    ' `FixBound` receives 0 and the scroll bar's `Maximum` as bounds. The cursor
                    ' below still gets the unbounded `BeatPos`.
                    TrackEditor.HScrollBar1.Value = FixBound(musicInfo.BeatPos, 0, TrackEditor.HScrollBar1.Maximum)

                    Project.Cursor.SetPosition(musicInfo.BeatPos)

                End If
            End If

        End If

    End Sub

    Private Sub MusicEventsView1_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles MusicEventsView1.ItemSelectionChanged
        ' Skipped while `UpdateMusicTab` is rebuilding. Otherwise every row's state is sent to the
        ' editor, not just the row that changed.
        If MusicEventsView1.Tag Is Nothing Then
            For Each item As ListViewItem In MusicEventsView1.Items
                If item IsNot Nothing Then
                    Dim info As MusicTabEvent = CType(item.Tag, MusicTabEvent)

                    TrackEditor.MusicTab_SelectEvent(info.ID, item.Selected)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds a file from the music library to the selected music channel. The flow runs through the
    ''' library dialog, a validity check, and `frmAddAudioFile` (which picks the position and the
    ''' move-events option), then calls `pvAddAudioFile`. Any path that reaches a music channel
    ''' exits before the closing message, so that message appears only when no music channel is
    ''' selected.
    ''' </summary>
    Private Sub btnChnTAB_AddMusicFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChnTAB_AddMusicFile.Click
        Dim EditingEvents As Boolean = False
        If Project Is Nothing Then Exit Sub

        If Project.IsPlayingOrRecording Or EditingEvents = True Then Exit Sub

        If SelectedChannelID > 0 Then
            Dim doOBJ As Object = Project.Channel(SelectedChannelID)

            If TypeOf doOBJ Is AudioChannel Then
                Dim wChn As AudioChannel = CType(doOBJ, AudioChannel)

                If wChn.IsMusicChannel Then
                    Dim wMusicAddform As New frmAudioLibrary
                    wMusicAddform.pvAudioLibrary = GlobalModule.GlobalModule.MusicLibrary

                    wMusicAddform.Text = "Add audio file [" & wChn.ChannelName & "]"
                    wMusicAddform.Tag = wMusicAddform.Text

                    wMusicAddform.UpdateFileListView(Nothing)


                    ' The file is checked with `AudioFileInfo.Valid` before the placement dialog
                    ' is shown. An invalid file gets a message and nothing is added.
                    If wMusicAddform.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        Dim info As New AudioFileInfo(wMusicAddform.SelectedFile)

                        If info.Valid Then
                            Dim NewPosition As Double = Project.Cursor.Position

                            Dim frmAddAudioFile As New Main.frmAddAudioFile
                            frmAddAudioFile.File = wMusicAddform.SelectedFile
                            frmAddAudioFile.Project = Project
                            ' The placement dialog starts at the current cursor position and may
                            ' return a different `CurPosition`.
                            frmAddAudioFile.CurPosition = NewPosition

                            ' Cancelling the placement dialog disposes both dialogs and leaves the
                            ' project untouched.
                            If frmAddAudioFile.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                                frmAddAudioFile.Dispose()
                                wMusicAddform.Dispose()
                                Exit Sub
                            End If

                            ' `CheckBox2` on the placement dialog decides whether later events are
                            ' pushed back to make room.
                            pvAddAudioFile(info, wChn, frmAddAudioFile.CurPosition, frmAddAudioFile.CheckBox2.Checked)
                            frmAddAudioFile.Dispose()
                        Else
                            MsgBox("Invalid file", , "Error")
                        End If
                    End If

                    wMusicAddform.Dispose()
                    Exit Sub
                End If
            End If
        End If

        MsgBox("Please select a music channel first", MsgBoxStyle.Exclamation, "Add audio file")

    End Sub

    ''' <summary>
    ''' Inserts `File` at `wBeatPos` on the music channel as one undoable step. With `MoveEvents`,
    ''' it first shifts every channel's events and automation at or after that position by the
    ''' file's length in beats. Snapshots are taken before moving, and only states that actually
    ''' changed are added. When any automation moves, the undo is retyped as MultipleChannels.
    ''' </summary>
    Public Sub pvAddAudioFile(ByVal File As AudioEngine.AudioFileInfo, ByVal musicChannel As AudioChannel, ByVal wBeatPos As Double, ByVal MoveEvents As Boolean)
        Dim Undo As New UndoClass
        With Undo
            .ChannelID = musicChannel.ID
            .UndoType = UndoState.UndoStateTypeENUM.Events
            .Title = "add audio file"

            Dim UndoChannelState As New UndoState.EventsCopy
            ' Captures the music channel's events before the insert, so undo removes the new
            ' event.
            UndoChannelState.SaveState(Project, musicChannel.ID)
            Undo.States.Add(UndoChannelState)

            Dim wEvent As WaveEventClass

            If MoveEvents Then
                'Move other events
                Dim MidiClock As AudioEngine.MidiClock = Project.AudioEngine.MidiClock
                Dim EndPosInSamples As Long
                Dim MoveDistance As Double

                ' Converts the start beat to a sample and adds the file length in samples. For
                ' example, a 2 s file at a SampleRate of 44100 adds 88200 samples.
                EndPosInSamples = MidiClock.GetSample_From_BeatN(wBeatPos, 0) + (File.FileLengthSecs * AudioEngine.AE.SampleRate)
                ' Converting the end sample back to beats and subtracting the start gives the
                ' shift in beats, measured by the clock over exactly that stretch of time.
                MoveDistance = MidiClock.GetBeatN_From_Sample(EndPosInSamples, 0) - wBeatPos

                For Each ChannelID As Long In Project.ChannelsOrder
                    Dim listAuto As New List(Of AutomationClass)
                    Dim doOBJ As Object = Project.Channel(ChannelID)

                    If TypeOf doOBJ Is AudioChannel Then
                        listAuto = CType(doOBJ, AudioChannel).Automation
                    ElseIf TypeOf doOBJ Is MidiChannel Then
                        listAuto = CType(doOBJ, MidiChannel).Automation
                    End If

                    For Each wAuto As AutomationClass In listAuto
                        ' The snapshot is taken before the move but is kept in the undo only if at
                        ' least one point moved.
                        Dim autoEvents As New UndoState.AutomationEvents
                        autoEvents.AutomationID = wAuto.ID
                        autoEvents.SaveState(Project, ChannelID)

                        If util_MoveAutomationPoints(wAuto, wBeatPos, MoveDistance) Then
                            Undo.States.Add(autoEvents)

                            Undo.ChannelID = 0
                            Undo.UndoType = UndoState.UndoStateTypeENUM.MultipleChannels
                        End If
                    Next

                    ' Other channels get a fresh events snapshot before their events move. The
                    ' music channel's own events were captured at the start.
                    If ChannelID <> musicChannel.ID Then
                        UndoChannelState = New UndoState.EventsCopy
                        UndoChannelState.SaveState(Project, ChannelID)
                    End If

                    If util_MoveChannelEvents(ChannelID, wBeatPos, MoveDistance) Then
                        Undo.States.Add(UndoChannelState)
                        Undo.ChannelID = 0
                    End If

                Next
            End If

            ' The event list is locked for the insert, in the same way `util_MoveChannelEvents`
            ' locks it around moves.
            musicChannel.AudioEngineEvents.LockEventList()
            wEvent = Project.Edit.Events.AddAudioEvent(musicChannel.ID, wBeatPos, File, True)
            musicChannel.AudioEngineEvents.UnLockEventList()

        End With

        ' Registered after all changes, while the snapshots still hold the state from before them.
        Project.Undo.AddUndo(Undo)

        Project.RaiseEvent_UpdateEventsView(Me, -1)
        Project.RaiseEvent_ProjectLengthChanged(Me)
    End Sub

    ''' <summary>
    ''' Shifts every audio or MIDI event at or after `StartBeatN` by `Distance` beats, under the
    ''' channel's event-list lock. It returns True if at least one event moved. Any other channel
    ''' type returns False.
    ''' </summary>
    Private Function util_MoveChannelEvents(ByVal ChannelID As Long, ByVal StartBeatN As Double, ByVal Distance As Double) As Boolean
        Dim doOBJ As Object = Project.Channel(ChannelID)

        util_MoveChannelEvents = False

        If TypeOf doOBJ Is AudioChannel Then
            Dim wChn As AudioChannel = CType(doOBJ, AudioChannel)

            wChn.AudioEngineEvents.LockEventList()

            For Each wWaveEvent As WaveEventClass In wChn.AudioEngineEvents.EventsList
                ' Uses `>=`, so an event exactly at the insertion point moves too.
                If wWaveEvent.BeatPos >= StartBeatN Then
                    Project.Edit.Events.MoveEvent(wWaveEvent.ID, Distance, ChannelID)
                    util_MoveChannelEvents = True
                End If
            Next

            wChn.AudioEngineEvents.UnLockEventList()
        ElseIf TypeOf doOBJ Is MidiChannel Then
            Dim wChn As MidiChannel = CType(doOBJ, MidiChannel)

            wChn.AudioEngineEvents.LockEventList()

            For Each wMidiEvent As MidiEvent In wChn.AudioEngineEvents.MidiEvents
                If wMidiEvent.BeatN >= StartBeatN Then
                    Project.Edit.Events.MoveEvent(wMidiEvent.ID, Distance, ChannelID)
                    util_MoveChannelEvents = True
                End If
            Next

            wChn.AudioEngineEvents.UnLockEventList()
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shifts automation points strictly after `StartBeatN`, starting from index 2, so the first
    ''' two points never move. For example, with points at beats 0, 0, 4 and 8, a start of 4 and a
    ''' distance of 2, only the point at 8 moves, to 10.
    ''' </summary>
    Private Function util_MoveAutomationPoints(ByVal auto As AutomationClass, ByVal StartBeatN As Double, ByVal Distance As Double) As Boolean
        Dim EventMoved As Boolean = False

        For i As Integer = 2 To auto.Points.Count - 1
            With auto.Points(i)
                If .BeatN > StartBeatN Then
                    .BeatN += Distance
                    EventMoved = True
                End If
            End With
        Next

        Return EventMoved
    End Function


    ''' <summary>
    ''' While recording, the record button shows pink with red text.
    ''' </summary>
    Private Sub Project_evStartRecording(ByVal Cursor As PlaybackCursor) Handles Project.evStartRecording
        btnRecord.BackColor = Color.Pink
        btnRecord.ForeColor = Color.Red

    End Sub

    ''' <summary>
    ''' Restores the record button's default look.
    ''' </summary>
    Private Sub Project_evStopRecording(ByVal Cursor As PlaybackCursor) Handles Project.evStopRecording
        btnRecord.BackColor = Color.Transparent
        btnRecord.ForeColor = SystemColors.ControlText

    End Sub

    ''' <summary>
    ''' Length changes, event edits and editor selection changes all rebuild the music tab, which
    ''' keeps its list and selection current.
    ''' </summary>
    Private Sub Project_ProjectLengthChanged(ByVal Sender As System.Object) Handles Project.ProjectLengthChanged
        UpdateMusicTab()
    End Sub

    Private Sub Project_UpdateEventsView(ByVal Sender As System.Object, ByVal ChannelID As Long) Handles Project.UpdateEventsView
        UpdateMusicTab()
    End Sub

    Private Sub Project_ChangedProjectName(ByVal Sender As Object) Handles Project.ChangedProjectName
        Me.Text = "Easy audio mixer - " & Project.DisplayName
    End Sub

    Private Sub TrackEditor_Editor_SelectionChanged() Handles TrackEditor.Editor_SelectionChanged
        UpdateMusicTab()
    End Sub

    ''' <summary>
    ''' Backups go through the normal save path, with True as its second argument.
    ''' </summary>
    Private Sub Project_DoBackup() Handles Project.DoBackup
        SaveFileManager.SaveProject(Project, True)
    End Sub

    ''' <summary>
    ''' An empty caption means there is nothing to undo or redo. In each case the toolbar button and
    ''' the menu item are kept identical.
    ''' </summary>
    Private Sub Project_UpdateUndoRedoList() Handles Project.UpdateUndoRedoList
        Dim UndoCaption As String = Project.Undo.UndoCaption

        If UndoCaption = "" Then
            btnUndo.Enabled = False
            btnUndo.Text = "Undo"

            mnuUndo.Enabled = False
            mnuUndo.Text = "Undo"
        Else
            btnUndo.Enabled = True
            btnUndo.Text = "Undo " & UndoCaption

            mnuUndo.Enabled = True
            mnuUndo.Text = "Undo " & UndoCaption

        End If

        Dim RedoCaption As String = Project.Undo.RedoCaption

        If RedoCaption = "" Then
            btnRedo.Enabled = False
            btnRedo.Text = "Redo"

            mnuRedo.Enabled = False
            mnuRedo.Text = "Redo"
        Else
            btnRedo.Enabled = True
            btnRedo.Text = "Redo " & RedoCaption

            mnuRedo.Enabled = True
            mnuRedo.Text = "Redo " & RedoCaption

        End If


    End Sub


#End Region

End Class
