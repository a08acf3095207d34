Imports System.Threading
Imports Main

''' <summary>
''' The main window with a new project, as the start menu's Create leaves it (CreateNewProject with
''' its default channels, the track editor inside the window), on its own window thread. The engine
''' is initialized only when nothing has yet; frmMain is not shown, so its start does not run again.
''' </summary>
Public Class EditJobsFixture
    Implements IDisposable

    Public Frm As frmMain
    Public Wav As String
    ''' <summary>Messages that came up, closed so that a failing step does not wait on them.</summary>
    Public ReadOnly Messages As New List(Of String)
    Private Invoker As Control
    Private WithEvents Closer As System.Windows.Forms.Timer

    Public Sub New()
        Dim Ready As New ManualResetEvent(False)
        Dim UI As New Thread(Sub()
                                 Invoker = New Control()
                                 Invoker.CreateControl()
                                 Ready.Set()
                                 Application.Run()
                             End Sub)
        UI.IsBackground = True
        UI.SetApartmentState(ApartmentState.STA)
        UI.Start()
        Ready.WaitOne()
        ' Two seconds of a 16-bit stereo 440 Hz tone at 44100 Hz.
        Wav = Path.Combine(Path.GetTempPath(), "eam edit tone.wav")
        Using W As New BinaryWriter(File.Create(Wav))
            Dim Samples As Integer = 44100 * 2
            W.Write("RIFF".ToCharArray()) : W.Write(36 + Samples * 4) : W.Write("WAVEfmt ".ToCharArray())
            W.Write(16) : W.Write(CShort(1)) : W.Write(CShort(2)) : W.Write(44100) : W.Write(44100 * 4) : W.Write(CShort(4)) : W.Write(CShort(16))
            W.Write("data".ToCharArray()) : W.Write(Samples * 4)
            For i As Integer = 0 To Samples - 1
                Dim S As Short = CShort(8000 * Math.Sin(2 * Math.PI * 440 * i / 44100))
                W.Write(S) : W.Write(S)
            Next
        End Using
        Run(Sub()
                If Not AudioEngine.AE.Global_Initialized Then Assert.True(AudioEngine.AE.Global_Init(0), AudioEngine.AE.Global_Init_ERRORMSG)
                Closer = New System.Windows.Forms.Timer With {.Interval = 200, .Enabled = True}
                ' The input the user chose once, so a new project does not ask for it.
                If GlobalSettings.Engine.DefaultInput = "" Then GlobalSettings.Engine.DefaultInput = AudioEngine.AE.ASIOInputs(0).Name
                Frm = New frmMain()
                ' What the window's Load does: frmMainObj and the DPI scale.
                GetType(Form).GetMethod("OnLoad", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Frm, New Object() {EventArgs.Empty})
                Frm.TrackEditor = New frmTrackEditor()
                Dim Folder As String = Path.Combine(Path.GetTempPath(), "eam edit " & Guid.NewGuid().ToString("N"))
                Assert.True(Frm.CreateNewProject(Folder & "\edit.eamixer", True))
            End Sub)
    End Sub

    Private Sub Closer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Closer.Tick
        For Each F As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If F.Visible AndAlso F.GetType().Name = "MessageBoxForm" Then
                Messages.Add(String.Join(" ", F.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                F.Close()
            End If
        Next
    End Sub

    ''' <summary>Runs Work on the window thread; no message may have come up meanwhile.</summary>
    Public Sub Run(ByVal Work As Action)
        Dim Failure As Exception = Nothing
        Invoker.Invoke(CType(Sub()
                                 Try
                                     Work()
                                 Catch ex As Exception
                                     Failure = ex
                                 End Try
                             End Sub, MethodInvoker))
        If Failure IsNot Nothing Then Throw New Exception(Failure.Message, Failure)
        Assert.Empty(Messages)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Run(Sub()
                Closer.Stop()
                ' Closed as the program closes a project, which stops its engine thread.
                Frm.Project.Close()
                Frm.Dispose()
            End Sub)
        Invoker.BeginInvoke(CType(Sub() Application.ExitThread(), MethodInvoker))
    End Sub
End Class

''' <summary>
''' Jobs 7, 8 and 10 from the main window: editing events, channels and automation, each undone and
''' redone through the toolbar.
''' </summary>
Public Class EditJobsTests
    Implements IClassFixture(Of EditJobsFixture)

    Private ReadOnly Fx As EditJobsFixture

    Public Sub New(ByVal Fx As EditJobsFixture)
        Me.Fx = Fx
    End Sub

    Private ReadOnly Property P As ProjectClass
        Get
            Return Fx.Frm.Project
        End Get
    End Property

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
        Dim Ev As AudioEngine.WaveEventClass = P.Edit.Events.AddAudioEvent(Chn.ID, 4, New AudioEngine.AudioFileInfo(Fx.Wav), True)
        Chn.AudioEngineEvents.UnLockEventList()
        Ev.Selected = True
        Return Chn
    End Function

    Private Shared Function Events(ByVal Chn As AudioChannel) As List(Of AudioEngine.WaveEventClass)
        Return Chn.AudioEngineEvents.EventsList.Cast(Of AudioEngine.WaveEventClass)().OrderBy(Function(e) e.BeatPos).ToList()
    End Function

    ''' <summary>Answers the next modal window of the given type with the named button.</summary>
    Private Sub AnswerNext(ByVal FormType As String, ByVal ButtonName As String)
        Dim T As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler T.Tick, Sub()
                               For Each F As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If F.Visible AndAlso F.GetType().Name = FormType Then
                                       T.Stop()
                                       CType(F.Controls.Find(ButtonName, True)(0), Button).PerformClick()
                                   End If
                               Next
                           End Sub
        T.Start()
    End Sub

    <Fact>
    Public Sub EditEvents_FromToolbarAndMenus_EachUndoneAndRedone()
        Fx.Run(Sub()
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
                   AnswerNext("frmPasteAt", "btnPaste")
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
                   P.Edit.Events.AddAudioEvent(Locked.ID, 4, New AudioEngine.AudioFileInfo(Fx.Wav), True).Selected = True
                   Locked.AudioEngineEvents.UnLockEventList()
                   Fx.Frm.TrackEditor.UpdateChannelsControls()
                   Click("btnDelete")
                   Assert.Single(Locked.AudioEngineEvents.EventsList)
                   Assert.True(P.Edit.Track.RemoveChannel(Locked.ID))
                   P.RaiseEvent_UpdateTracksView(Me)
               End Sub)
    End Sub

    <Fact>
    Public Sub Channels_AddEachKindFromChannelMenu_ThenChannelTab()
        Fx.Run(Sub()
                   ' A MIDI channel, undone, redone, and undone again (the project file keeps no MIDI channel).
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
                   ' The window is not shown here, so the button's click is raised directly.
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
        Fx.Run(Sub()
                   Dim Chn As AudioChannel = ChannelWithEvent()
                   Dim A As AudioEngine.WaveEventClass = Events(Chn)(0)
                   Dim Len As Double = A.GetEndBeatN(P.AudioEngine.MidiClock) - A.BeatPos
                   Chn.AudioEngineEvents.LockEventList()
                   Dim B As AudioEngine.WaveEventClass = P.Edit.Events.AddAudioEvent(Chn.ID, 4 + Len - 1, New AudioEngine.AudioFileInfo(Fx.Wav), True)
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
        Fx.Run(Sub()
                   Dim Chn As AudioChannel = ChannelWithEvent()
                   Dim Lanes As Integer = Chn.Automation.Count
                   ' The setup window: add the first lane offered (Volume), then close.
                   Dim T As New System.Windows.Forms.Timer With {.Interval = 50}
                   AddHandler T.Tick, Sub()
                                          Dim F As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(o) TypeOf o Is frmChnAutomationSetup AndAlso o.Visible)
                                          If F Is Nothing Then Exit Sub
                                          T.Stop()
                                          CType(F.Controls.Find("btnAdd", True)(0), Button).PerformClick()
                                          F.Close()
                                      End Sub
                   T.Start()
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
