Imports Main

''' <summary>
''' Jobs 7, 8 and 10 from the main window: editing events, channels and automation, each undone and
''' redone through the toolbar.
''' </summary>
<Collection(MainWindowFixture.Name)>
Public Class EditJobsTests

    Private ReadOnly Fx As MainWindowFixture
    Private ReadOnly P As ProjectClass

    ''' <summary>Each test gets a new project, as the start menu's Create leaves it.</summary>
    Public Sub New(ByVal Fx As MainWindowFixture)
        Me.Fx = Fx
        Fx.Reset()
        P = Fx.NewProject("edit")
    End Sub

    ''' <summary>Runs Work on the window thread; no message may have come up meanwhile.</summary>
    Private Sub Run(ByVal Work As Action)
        Fx.Run(Work)
        Assert.Empty(Fx.Messages)
    End Sub

    ''' <summary>Clicks a toolbar button or menu item of the main window, found by its name.</summary>
    Private Sub Click(ByVal Name As String)
        Dim Found As ToolStripItem = Nothing
        Dim Look As Action(Of ToolStripItemCollection) = Nothing
        Look = Sub(Items As ToolStripItemCollection)
                   For Each I As ToolStripItem In Items
                       If I.Name = Name Then Found = I
                       If TypeOf I Is ToolStripDropDownItem Then Look(CType(I, ToolStripDropDownItem).DropDownItems)
                   Next
               End Sub
        Dim Strips As New List(Of ToolStrip)
        Dim Walk As Action(Of Control) = Nothing
        Walk = Sub(C As Control)
                   If TypeOf C Is ToolStrip Then Strips.Add(CType(C, ToolStrip))
                   For Each Child As Control In C.Controls
                       Walk(Child)
                   Next
               End Sub
        Walk(Fx.Frm)
        For Each S As ToolStrip In Strips
            Look(S.Items)
        Next
        Assert.True(Found IsNot Nothing, Name & " not found")
        Found.PerformClick()
    End Sub

    ''' <summary>The first recording channel with one event of the tone at beat 4, selected.</summary>
    Private Function ChannelWithEvent() As AudioChannel
        Dim Chn As AudioChannel = P.AudioChannels.First(Function(c) c.ShowRecordButton)
        Chn.AudioEngineEvents.LockEventList()
        Chn.AudioEngineEvents.EventsList.Clear()
        Dim Ev As AudioEngine.WaveEventClass = P.Edit.Events.AddAudioEvent(Chn.ID, 4, New AudioEngine.AudioFileInfo(Fx.Tone), True)
        Chn.AudioEngineEvents.UnLockEventList()
        Ev.Selected = True
        Return Chn
    End Function

    Private Shared Function Events(ByVal Chn As AudioChannel) As List(Of AudioEngine.WaveEventClass)
        Return Chn.AudioEngineEvents.EventsList.Cast(Of AudioEngine.WaveEventClass)().OrderBy(Function(e) e.BeatPos).ToList()
    End Function

    <Fact>
    Public Sub EditEvents_FromToolbarAndMenus_EachUndoneAndRedone()
        Run(Sub()
                   Dim Chn As AudioChannel = ChannelWithEvent()
                   Dim Len As Double = Events(Chn)(0).LengthMS
                   ' Split at the cursor, one beat into the event.
                   P.Seek(5)
                   Click("btnSplit")
                   Assert.Equal(New Double() {4, 5}, Events(Chn).Select(Function(e) e.BeatPos).ToArray())
                   Assert.Equal(Len, Events(Chn).Sum(Function(e) e.LengthMS), 3)
                   Click("btnUndo")
                   Assert.Single(Events(Chn))
                   Click("btnRedo")
                   Assert.Equal(2, Events(Chn).Count)

                   ' Select none, all; clip gain of the selection through the gain window's OK.
                   Click("mnuSelectNone")
                   Assert.DoesNotContain(Events(Chn), Function(e) e.Selected)
                   Click("mnuSelectAll")
                   Assert.All(Events(Chn), Sub(e) Assert.True(e.Selected))
                   Click("btnClipGain")
                   Dim Gain As Form = Application.OpenForms.Cast(Of Form)().Single(Function(f) TypeOf f Is frmGainSelect)
                   CType(Gain.Controls.Find("TrackBar1", True)(0), TrackBar).Value = -6
                   CType(Gain.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                   Assert.All(Events(Chn), Sub(e) Assert.Equal(-3.0, e.Gain))
                   Click("btnUndo")
                   Assert.All(Events(Chn), Sub(e) Assert.Equal(0.0, e.Gain))

                   ' Copy, then paste at the cursor on the selected channel.
                   Click("mnuSelectAll")
                   Click("btnCopy")
                   P.Seek(20)
                   Chn.Selected = True
                   Click("btnPaste")
                   Assert.Equal(New Double() {4, 5, 20, 21}, Events(Chn).Select(Function(e) e.BeatPos).ToArray())
                   Click("btnUndo")
                   Assert.Equal(2, Events(Chn).Count)
                   ' Paste at: the dialog's Paste.
                   P.Seek(30)
                   Fx.Answer = Sub(F) If TypeOf F Is frmPasteAt Then MainWindowFixture.Find(Of Button)(F, "btnPaste").PerformClick()
                   Click("mnuPasteAt")
                   Assert.Equal(New Double() {4, 5, 30, 31}, Events(Chn).Select(Function(e) e.BeatPos).ToArray())
                   Click("btnUndo")

                   ' Cut takes the selection away; delete the second half only.
                   Click("mnuSelectAll")
                   Click("btnCut")
                   Assert.Empty(Events(Chn))
                   Click("btnUndo")
                   Assert.Equal(2, Events(Chn).Count)
                   Click("mnuSelectNone")
                   Events(Chn)(1).Selected = True
                   Click("btnDelete")
                   Assert.Equal(New Double() {4}, Events(Chn).Select(Function(e) e.BeatPos).ToArray())
                   Click("btnUndo")
                   Assert.Equal(2, Events(Chn).Count)
                   Click("btnRedo")
                   Assert.Single(Events(Chn))

                   ' A channel that gets its row while Locked (a clone copies the mode) keeps its events.
                   Dim Locked As AudioChannel = P.AudioChannel(P.Edit.Track.AddNewAudioTrack())
                   Locked.EditMode = GUIControls.GFTrackEditSettingsCtrl.EditModeENUM.Locked
                   Locked.AudioEngineEvents.LockEventList()
                   P.Edit.Events.AddAudioEvent(Locked.ID, 4, New AudioEngine.AudioFileInfo(Fx.Tone), True).Selected = True
                   Locked.AudioEngineEvents.UnLockEventList()
                   Fx.Frm.TrackEditor.UpdateChannelsControls()
                   Click("btnDelete")
                   Assert.Single(Locked.AudioEngineEvents.EventsList)
                   Assert.True(P.Edit.Track.RemoveChannel(Locked.ID))
                   P.RaiseEvent_UpdateTracksView(Me)
               End Sub)
    End Sub

    <Fact>
    Public Sub BrushCopy_OfAnEventRunningPastTheBrush_PastesThePartInside()
        Run(Sub()
                   Dim Chn As AudioChannel = ChannelWithEvent()
                   ' The brush, from beat 3 to 5, holds the event's first beat.
                   Fx.Frm.TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush
                   Dim Rows As IEnumerable = MainWindowFixture.Field(Of IEnumerable)(Fx.Frm.TrackEditor, "Channels")
                   Dim Strip As GFTrackEventsCtrlParentClass = Rows.Cast(Of Object)().First(Function(r) CLng(r.ID) = Chn.ID).TrackEventsCtrl
                   Strip.BrushArea.StartBeatN = 3 : Strip.BrushArea.EndBeatN = 5
                   Click("btnCopy")
                   Fx.Frm.TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Standard
                   P.Seek(20)
                   Chn.Selected = True
                   Click("btnPaste")
                   Assert.Equal(New Double() {4, 20}, Events(Chn).Select(Function(e) e.BeatPos).ToArray())
                   Assert.Equal(21.0, Events(Chn)(1).GetEndBeatN(P.AudioEngine.MidiClock), 3)
               End Sub)
    End Sub

    <Fact>
    Public Sub Channels_AddEachKindFromChannelMenu_ThenChannelTab()
        Run(Sub()
                   ' A MIDI channel, undone, redone, and undone again, so that it is not among the channels added next.
                   Dim Before As List(Of Long) = P.ChannelsOrder.ToList()
                   Click("mnuAddMidiChannel")
                   Dim MidiID As Long = P.ChannelsOrder.Except(Before).Single()
                   Assert.Equal("Midi 1", CType(P.Channel(MidiID), MidiChannel).ChannelName)
                   Click("btnUndo")
                   Assert.Null(P.Channel(MidiID))
                   Click("btnRedo")
                   Assert.Equal("Midi 1", CType(P.Channel(MidiID), MidiChannel).ChannelName)
                   Assert.Contains(MidiID, P.ChannelsOrder)
                   Click("btnUndo")
                   Assert.Null(P.Channel(MidiID))
                   For Each Item As String In {"mnuAddAudioChannel", "mnuAddMusicChannel", "mnuAddAuxiliar", "mnuAddSubGroup"}
                       Click(Item)
                   Next
                   Dim Added As List(Of Long) = P.ChannelsOrder.Except(Before).ToList()
                   Assert.Equal(New String() {"Channel 2", "Music 2", "Aux 1", "SubGroup 1"}, Added.Select(Function(id) P.Util.GetChannelName(id)).ToArray())
                   ' Mains stay last in the order.
                   Assert.Equal("Main 1", P.Util.GetChannelName(P.ChannelsOrder.Last()))
                   ' Each add is one undo step.
                   Click("btnUndo")
                   Assert.Null(P.Channel(Added.Last()))
                   Click("btnRedo")
                   Assert.Equal(AudioChannel.AudioChannelType.SubGroup, P.AudioChannel(Added.Last()).Type)

                   ' The channel tab acts on the selected channel.
                   Dim Aux As AudioChannel = P.AudioChannel(Added(2))
                   Aux.Selected = True
                   ' The button's click is raised directly, whichever of the window's tabs is in front.
                   GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Fx.Frm.Controls.Find("btnMute", True)(0), New Object() {EventArgs.Empty})
                   Assert.True(Aux.Mute)
                   Dim Pan As TrackBar = CType(Fx.Frm.Controls.Find("TrkBarPan", True)(0), TrackBar)
                   Pan.Value = 150
                   GetType(TrackBar).GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Pan, New Object() {EventArgs.Empty})
                   Assert.Equal(0.5, Aux.Pan)
                   Click("btnUndo")
                   Assert.Equal(0.0, Aux.Pan)
                   Click("btnClearMute")
                   Assert.False(Aux.Mute)
                   ' Voice removal of a music channel reaches its engine channel.
                   Dim Music As AudioChannel = P.AudioChannel(Added(1))
                   Music.Selected = True
                   CType(Fx.Frm.Controls.Find("TrkBarVoiceRemoval", True)(0), TrackBar).Value = 60
                   Assert.Equal(0.6, Music.AudioEngineChannel.VoiceRemoval, 6)
                   ' The master volume's popup sets the output factor.
                   Click("btnVolume")
                   Dim Master As Form = Application.OpenForms.Cast(Of Form)().Single(Function(f) TypeOf f Is frmMainVolume)
                   CType(Master.Controls.Find("TrackBar1", True)(0), TrackBar).Value = 50
                   Assert.Equal(0.5, AudioEngine.AE_WDM.WDM_VolumeFactor, 6)
                   CType(Master.Controls.Find("TrackBar1", True)(0), TrackBar).Value = 100
                   Master.Close()

                   ' In the properties window, Up with the first two channels selected leaves them in their order.
                   Dim Order As List(Of Long) = P.ChannelsOrder.ToList()
                   Fx.Answer = Sub(F)
                                   If TypeOf F IsNot frmChnProperties Then Exit Sub
                                   MainWindowFixture.Find(Of ListBox)(F, "ListBox1").SetSelected(1, True)
                                   MainWindowFixture.Find(Of Button)(F, "btnMoveUp").PerformClick()
                                   Assert.Equal(Order, P.ChannelsOrder)
                                   MainWindowFixture.Find(Of Button)(F, "Cancel_Button").PerformClick()
                               End Sub
                   Dim Props As New frmChnProperties With {.Project = P, .ChannelID = Order(0)}
                   Props.ShowDialog(Fx.Frm)

                   ' Hidden in its properties, the channel's row leaves the editor; shown again, it comes back.
                   Aux.Visible = False
                   P.RaiseEvent_UpdateTracksView(Me)
                   Assert.DoesNotContain(Aux.ID, RowChannels())
                   Assert.Contains(Added(0), RowChannels())
                   Aux.Visible = True
                   P.RaiseEvent_UpdateTracksView(Me)
                   Assert.Contains(Aux.ID, RowChannels())
               End Sub)
    End Sub

    <Fact>
    Public Sub FadesAndCrossfade_FollowTheCursorAndTheOverlap_MoveStopsAtZero()
        Run(Sub()
                   Dim Chn As AudioChannel = ChannelWithEvent()
                   Dim A As AudioEngine.WaveEventClass = Events(Chn)(0)
                   Dim Len As Double = A.GetEndBeatN(P.AudioEngine.MidiClock) - A.BeatPos
                   Chn.AudioEngineEvents.LockEventList()
                   Dim B As AudioEngine.WaveEventClass = P.Edit.Events.AddAudioEvent(Chn.ID, 4 + Len - 1, New AudioEngine.AudioFileInfo(Fx.Tone), True)
                   Chn.AudioEngineEvents.UnLockEventList()
                   B.Selected = True
                   ' The one beat where the two overlap becomes A's fade-out and B's fade-in.
                   P.Edit.Events.CrossfadeSelectedEvents()
                   Assert.Equal(1.0, A.FadeOUT_LengthBeats, 6)
                   Assert.Equal(1.0, B.FadeIN_LengthBeats, 6)
                   Assert.Equal(0.0, A.FadeIN_LengthBeats)

                   ' A fade-in up to the cursor; a longer one than there is room for shortens the fade-out.
                   Assert.True(P.Edit.Events.SetFadeIn_ByCursorPos(A.ID, 5, Chn.ID))
                   Assert.Equal(1.0, A.FadeIN_LengthBeats, 6)
                   Assert.False(P.Edit.Events.SetFadeIn_ByCursorPos(A.ID, 4 + Len + 1, Chn.ID))
                   P.Edit.Events.SetFadeIn(A.ID, Len - 0.25, Chn.ID)
                   Assert.Equal(0.25, A.FadeOUT_LengthBeats, 6)

                   P.Edit.Events.MoveEvent(B.ID, -100, Chn.ID)
                   Assert.Equal(0.0, B.BeatPos)
               End Sub)
    End Sub

    ''' <summary>The channels that have a row in the track editor.</summary>
    Private Function RowChannels() As List(Of Long)
        Dim Container As Control = Fx.Frm.TrackEditor.Controls.Find("GfControlContainer1", True)(0)
        Return CType(Container, GUIControls.GFControlContainer).ChildControls.OfType(Of GUIControls.GFTrackEditSettingsCtrl)().Select(Function(s) s.ChannelID).ToList()
    End Function

    ''' <summary>Clicks the Automation button of the channel's row in the track editor.</summary>
    Private Sub ClickAutomationButton(ByVal ChannelID As Long)
        Dim Container As Control = Fx.Frm.TrackEditor.Controls.Find("GfControlContainer1", True)(0)
        Dim Settings As GUIControls.GFTrackEditSettingsCtrl = CType(Container, GUIControls.GFControlContainer).ChildControls.OfType(Of GUIControls.GFTrackEditSettingsCtrl)().Single(Function(s) s.ChannelID = ChannelID)
        Dim Btn As GUIControls.GFControlClass = Settings.GetChildControls().OfType(Of GUIControls.GFButton)().Single(Function(b) b.Text = "Automation")
        Dim X As Integer = Btn.Rect.X + Btn.Rect.Width \ 2, Y As Integer = Btn.Rect.Y + Btn.Rect.Height \ 2
        For Each E As String In {"MouseMove", "MouseDown", "MouseUp"}
            GetType(Control).GetMethod("On" & E, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Container, New Object() {New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)})
        Next
    End Sub

    <Fact>
    Public Sub Automation_SetupAddsAVolumeLane_PointsDriveTheChannel()
        Run(Sub()
                   Dim Chn As AudioChannel = ChannelWithEvent()
                   Dim Lanes As Integer = Chn.Automation.Count
                   ' The setup window: add the first lane offered (Volume), then close.
                   Fx.Answer = Sub(F) If TypeOf F Is frmChnAutomationSetup Then MainWindowFixture.Find(Of Button)(F, "btnAdd").PerformClick() : F.Close()
                   ClickAutomationButton(Chn.ID)
                   Assert.Equal(Lanes + 1, Chn.Automation.Count)
                   Dim Auto As AudioEngine.AutomationClass = Chn.Automation.Last()
                   Assert.Equal(AudioEngine.AutomationClass.AutomationType_ENUM.Volume, Auto.AutomationType)
                   Assert.Contains(Auto, Chn.AudioEngineChannel.AutomationObjs)
                   Click("btnUndo")
                   Assert.Equal(Lanes, Chn.Automation.Count)
                   Click("btnRedo")
                   Auto = Chn.Automation.Last()
                   Assert.Equal(AudioEngine.AutomationClass.AutomationType_ENUM.Volume, Auto.AutomationType)

                   ' A point drawn at beat 8, as the lane's "Add point" does, shapes what playback reads.
                   Auto.LockEventList()
                   P.Edit.Automation.AddPoint(Auto, 8, 1.0)
                   Auto.UnLockEventList()
                   Assert.Equal(1.0, Auto.GetValueAtPosition(8), 6)
                   Assert.True(Auto.GetValueAtPosition(4) < Auto.GetValueAtPosition(6))
                   ' Moving the selected point down two tenths.
                   Auto.Points.ForEach(Sub(pt) pt.Selected = (pt.BeatN = 8))
                   Assert.True(P.Edit.Automation.MoveSelectedPoints(Auto, 0, -0.2))
                   Assert.Equal(0.8, Auto.GetValueAtPosition(8), 6)
               End Sub)
    End Sub

End Class
