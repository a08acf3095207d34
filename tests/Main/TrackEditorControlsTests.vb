Imports System.Reflection
Imports AudioEngine
Imports GUIControls
Imports Main

''' <summary>
''' The track editor's event strips as frmTrackEditor joins them: a strip built from a project,
''' given the channel's events, placed in a GFControlContainer, and driven by the container's own
''' mouse events.
''' </summary>
Public Class TrackEditorControlsTests

    Private Project As New ProjectClass
    Private Container As New GFControlContainer
    Private Raised As New List(Of String)

    Private Function NewEvent(ByVal ID As Long, ByVal BeatPos As Double, ByVal LengthBeats As Double) As WaveEventClass
        Dim Ev As New WaveEventClass
        Ev.ID = ID
        Ev.BeatPos = BeatPos
        Ev.StartSampleMS = 0
        ' The project runs at 60 BPM, so a beat is 1000 ms.
        Ev.EndSampleMS = LengthBeats * 1000
        Ev.Title = "ev" & ID
        Return Ev
    End Function

    ''' <summary>
    ''' An audio strip at X 300 showing beats from 8 at 20 pixels per beat, as util_CreateControls
    ''' builds it.
    ''' </summary>
    Private Function NewAudioStrip(ByVal ParamArray Events() As WaveEventClass) As GFAudioTrackEventsCtrl
        Dim Data As New AudioEventsData(AE.SampleRate, Project.AudioEngine.MidiClock)
        Data.EventsList.AddRange(Events)

        Dim Strip As New GFAudioTrackEventsCtrl(Project)
        Strip.Automation = New List(Of AutomationClass)
        Strip.SourceEvents = Data
        Strip.SourceChannelID = 1
        Strip.ViewBeatPos = 8
        Strip.Rect = New Rectangle(300, 40, 600, 80)
        Strip.PixelsPerBeat = 20
        Container.Size = New Size(1000, 300)
        Container.AddControl(Strip)
        Strip.Resize()
        HookEvents(Strip)
        Return Strip
    End Function

    Private Sub HookEvents(ByVal Strip As iGFTrackEventCtrl)
        AddHandler Strip.evClearSelection, Sub() Raised.Add("clear")
        AddHandler Strip.evSelectionChanged, Sub(s, ev) Raised.Add("selection")
        AddHandler Strip.evStartMove, Sub(s, id, x, y) Raised.Add("move " & id)
        AddHandler Strip.evStartResizeLeft, Sub(s, id, x, y) Raised.Add("resizeleft " & id)
        AddHandler Strip.evStartResizeRight, Sub(s, id, x, y) Raised.Add("resizeright " & id)
        AddHandler Strip.evStartFadeIn, Sub(s, x) Raised.Add("fadein " & s.EventID)
        AddHandler Strip.evStartFadeOut, Sub(s, x) Raised.Add("fadeout " & s.EventID)
        AddHandler Strip.evStartSelection, Sub(x, y) Raised.Add("box")
        AddHandler Strip.evStartBrush, Sub(s, x, y) Raised.Add("brush")
        AddHandler Strip.evClickPlaybackCursor, Sub(s, x) Raised.Add("cursor " & x)
        AddHandler Strip.evStartAutomationMove, Sub(s, id, x, y) Raised.Add("automove " & id)
        AddHandler Strip.evRightClicked, Sub(s, id, x, y) Raised.Add("rightclick " & id)
        AddHandler Strip.evGridRightClick, Sub(s, x, y) Raised.Add("gridrightclick")
    End Sub

    ''' <summary>
    ''' Raises the container's own mouse event, so it dispatches to the strips as in the editor.
    ''' </summary>
    Private Sub Mouse(ByVal EventName As String, ByVal X As Integer, ByVal Y As Integer, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        Dim Method As MethodInfo = GetType(Control).GetMethod("On" & EventName, BindingFlags.Instance Or BindingFlags.NonPublic)
        Method.Invoke(Container, New Object() {New MouseEventArgs(Button, 1, X, Y, 0)})
    End Sub

    Private Function Waveform(ByVal Strip As GFTrackEventsCtrlParentClass, ByVal EventID As Long) As GFWaveformCtrl
        Return Strip.GetChildControls().OfType(Of GFWaveformCtrl)().First(Function(w) w.EventID = EventID AndAlso Not w.IsPreview)
    End Function

    <Fact>
    Public Sub BeatsMapToPixelsFromTheViewStart()
        Dim Strip = NewAudioStrip(NewEvent(5, 10, 2))

        Assert.Equal(340, Strip.BeatToPixel(10))
        Assert.Equal(10.0, Strip.PixelToBeat(340))
        ' The event from beat 10 to 12 is drawn from X 340, 40 pixels wide.
        Assert.Equal(New Rectangle(340, 41, 40, 77), Waveform(Strip, 5).FullRect)

        ' Scrolling the view moves it, and an event left of the view is not drawn.
        Strip.ViewBeatPos = 11
        Strip.UpdateEvents()
        Assert.Equal(280, Waveform(Strip, 5).FullRect.X)
        Assert.Equal(300, Waveform(Strip, 5).Rect.X)
        Strip.ViewBeatPos = 13
        Strip.UpdateEvents()
        Assert.Empty(Strip.GetChildControls())
    End Sub

    <Fact>
    Public Sub PressOnEventStartsMoveAndClickSelectsIt()
        Dim Ev1 = NewEvent(1, 9, 2), Ev2 = NewEvent(2, 12, 2)
        Ev2.Selected = True
        Dim Strip = NewAudioStrip(Ev1, Ev2)

        Mouse("MouseDown", 335, 90)
        Assert.Equal({"move 1"}, Raised)
        ' The press alone changes no selection, so a drag moves what is selected.
        Assert.False(Ev1.Selected)

        Mouse("MouseUp", 335, 90)
        Assert.Equal({"move 1", "clear", "selection"}, Raised)
        Assert.True(Ev1.Selected)
        Assert.True(Waveform(Strip, 1).Selected)
    End Sub

    <Fact>
    Public Sub ClickOnEmptyPlaceClearsAndMovesCursor()
        Dim Strip = NewAudioStrip(NewEvent(1, 9, 2))

        Mouse("MouseDown", 500, 90)
        Mouse("MouseUp", 500, 90)
        Assert.Equal({"box", "clear", "cursor 500"}, Raised)

        Raised.Clear()
        Strip.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush
        Mouse("MouseDown", 325, 90)
        Assert.Equal({"brush"}, Raised)
    End Sub

    <Fact>
    Public Sub RightClickSelectsTheEventBeforeItsMenu()
        Dim Ev1 = NewEvent(1, 9, 2)
        Dim Strip = NewAudioStrip(Ev1)

        Mouse("MouseUp", 335, 90, MouseButtons.Right)
        Assert.True(Ev1.Selected)
        Assert.Equal({"clear", "selection", "rightclick 1"}, Raised)

        Raised.Clear()
        Mouse("MouseUp", 600, 90, MouseButtons.Right)
        Assert.Equal({"gridrightclick"}, Raised)
    End Sub

    <Fact>
    Public Sub SelectionBoxReplacesOrAddsToTheSelection()
        Dim Ev1 = NewEvent(1, 9, 2), Ev2 = NewEvent(2, 20, 2)
        Ev1.Selected = True
        Dim Strip = NewAudioStrip(Ev1, Ev2)

        ' The host's box is in content coordinates: beat 0 at the strip's left edge. Beats 19 to
        ' 21 touch only the second event.
        Dim Box As New Rectangle(300 + 19 * 20, 50, 40, 20)
        Strip.SelectEvents(Box, Nothing, False)
        Assert.False(Ev1.Selected)
        Assert.True(Ev2.Selected)

        Ev1.Selected = True
        Ev2.Selected = False
        Strip.SelectEvents(Box, ConsoleModifiers.Shift, False)
        Assert.True(Ev1.Selected)
        Assert.True(Ev2.Selected)

        ' A box below the strip touches nothing.
        Strip.SelectEvents(New Rectangle(300 + 19 * 20, 200, 40, 20), Nothing, False)
        Assert.False(Ev1.Selected Or Ev2.Selected)
    End Sub

    <Fact>
    Public Sub FadeHandlesAndEdgesStartTheirDrags()
        Dim Ev1 = NewEvent(1, 10, 4)
        Ev1.FadeIN_LengthBeats = 1
        Dim Strip = NewAudioStrip(Ev1)
        Dim Wave = Waveform(Strip, 1)
        ' Event from X 340 to 420; the fade-in ends 20 pixels in.
        Assert.Equal(GFWaveformCtrl.HitZoneENUM.FadeIn, Wave.HitTest(360, 43))
        Assert.Equal(GFWaveformCtrl.HitZoneENUM.FadeOut, Wave.HitTest(419, 43))
        Assert.Equal(GFWaveformCtrl.HitZoneENUM.ResizeLeft, Wave.HitTest(341, 90))
        Assert.Equal(GFWaveformCtrl.HitZoneENUM.ResizeRight, Wave.HitTest(418, 90))
        Assert.Equal(GFWaveformCtrl.HitZoneENUM.Body, Wave.HitTest(380, 90))
        Assert.Equal(GFWaveformCtrl.HitZoneENUM.None, Wave.HitTest(430, 90))

        Mouse("MouseDown", 360, 43)
        Mouse("MouseDown", 419, 43)
        Mouse("MouseDown", 341, 90)
        Mouse("MouseDown", 418, 90)
        Assert.Equal({"fadein 1", "fadeout 1", "resizeleft 1", "resizeright 1"}, Raised)
    End Sub

    <Fact>
    Public Sub PreviewOffsetsApplyToSelectedEventsOnly()
        Dim Ev1 = NewEvent(1, 10, 4), Ev2 = NewEvent(2, 16, 2)
        Ev1.Selected = True
        Ev1.FadeOUT_LengthBeats = 3
        Dim Strip = NewAudioStrip(Ev1, Ev2)

        ' A fade-in dragged past the end stops at the event's length, and the fade-out gives way.
        Strip.FadeIn_AddBeats = 10
        Strip.UpdateEvents()
        Assert.Equal(80, Waveform(Strip, 1).FadeInPixels)
        Assert.Equal(0, Waveform(Strip, 1).FadeOutPixels)
        Strip.FadeIn_AddBeats = 0

        ' A move in copy mode shows the original and the moved copy; unselected events stay.
        Strip.MoveHorizonal_AddBeats = 2
        Strip.Move_CopyMode = True
        Strip.UpdateEvents()
        Dim Shown = Strip.GetChildControls().OfType(Of GFWaveformCtrl)().Where(Function(w) w.EventID = 1).Select(Function(w) w.FullRect.X).OrderBy(Function(x) x).ToList()
        Assert.Equal({340, 380}, Shown)
        Assert.Equal(460, Waveform(Strip, 2).FullRect.X)

        ' A left resize keeps the audio in place: the file start moves with the event start.
        Strip.MoveHorizonal_AddBeats = 0
        Strip.Move_CopyMode = False
        Strip.ResizeLeft_AddBeats = 1
        Strip.UpdateEvents()
        Assert.Equal(360, Waveform(Strip, 1).FullRect.X)
        Assert.Equal(1000.0, Waveform(Strip, 1).StartMS)
    End Sub

    Private Function NewAutomation(ByVal ParamArray BeatValues() As Double) As AutomationClass
        Dim Auto As New AutomationClass
        Auto.ID = 50
        ' Points 0 and 1 are the fixed ones at beats -1 and 0.
        Auto.Points.Add(New AutomationClass.AutomationPointClass(-1, 0.5, 100))
        Auto.Points.Add(New AutomationClass.AutomationPointClass(0, 0.5, 101))
        For I As Integer = 0 To BeatValues.Length - 1 Step 2
            Auto.Points.Add(New AutomationClass.AutomationPointClass(BeatValues(I), BeatValues(I + 1), 102 + I \ 2))
        Next
        Return Auto
    End Function

    <Fact>
    Public Sub AutomationPointPressStartsItsMove()
        Dim Strip = NewAudioStrip(NewEvent(1, 9, 4))
        Dim Auto = NewAutomation(10, 0.75)
        Strip.Automation.Add(Auto)

        ' Beat 10 is at X 340; value 0.75 of the 80 pixel height is 20 pixels below the top.
        Mouse("MouseDown", 341, 61)
        Assert.Equal({"clear", "automove 102"}, Raised)
        Assert.True(Auto.Points(2).Selected)

        ' The host's drag preview: the selected point is drawn 1 beat later and 0.25 higher.
        Strip.AutomationEditor.MoveHorizonal_AddBeats = 1
        Strip.AutomationEditor.MoveVertical_DifValue = 0.25
        Dim HitAuto As AutomationClass = Nothing, HitPoint As AutomationClass.AutomationPointClass = Nothing
        Assert.True(Strip.AutomationEditor.HitTestPoint(360, 40, HitAuto, HitPoint))
        Assert.Same(Auto.Points(2), HitPoint)

        ' Without editable automation the press goes to the event below.
        Raised.Clear()
        Strip.AutomationEditor.MoveHorizonal_AddBeats = 0
        Strip.AutomationEditor.MoveVertical_DifValue = 0
        Strip.AutomationEditable = False
        Mouse("MouseDown", 341, 61)
        Assert.Equal({"move 1"}, Raised)
    End Sub

    <Fact>
    Public Sub ZonesJoinAndHideThePointsTheyLandOn()
        Dim Flag = AutomationClass.AutomationPointClass.AutoPointFlagENUM.ZoneStartSel
        Dim EndFlag = AutomationClass.AutomationPointClass.AutoPointFlagENUM.ZoneEndSel
        Dim Pts As New List(Of AutomationClass.AutomationPointClass)
        For Each Pair In {({8.0, 10.0}), ({0.0, 4.0}), ({2.0, 6.0})}
            Pts.Add(New AutomationClass.AutomationPointClass With {.BeatN = Pair(0), .Flag = Flag})
            Pts.Add(New AutomationClass.AutomationPointClass With {.BeatN = Pair(1), .Flag = EndFlag})
        Next

        Dim Zones = GFAutomationEditor.MovePointZone.GenerateZoneList(Pts)
        Assert.Equal(2, Zones.Count)
        Assert.Equal({0.0, 6.0, 8.0, 10.0}, {Zones(0).BeatN1, Zones(0).BeatN2, Zones(1).BeatN1, Zones(1).BeatN2})
        Assert.True(Zones(1).PointIsInsideZone(12, 2))
        Assert.False(Zones(1).PointIsInsideZone(9, 2))

        ' While clips move 2 beats, an unselected point at beat 11 lies under the moved zone 8..10
        ' and is no longer drawn or hit.
        Dim Strip = NewAudioStrip()
        Dim Auto = NewAutomation(11, 0.5)
        Strip.Automation.Add(Auto)
        Dim HitAuto As AutomationClass = Nothing, HitPoint As AutomationClass.AutomationPointClass = Nothing
        Assert.True(Strip.AutomationEditor.HitTestPoint(Strip.BeatToPixel(11), 80, HitAuto, HitPoint))
        Strip.AutomationEditor.MovePointZones = Zones
        Strip.AutomationEditor.MoveHorizonal_AddBeats = 2
        Assert.False(Strip.AutomationEditor.HitTestPoint(Strip.BeatToPixel(11), 80, HitAuto, HitPoint))
    End Sub

    <Fact>
    Public Sub MidiNotesAreHitAndSelectedByTheStrip()
        Dim Data As New MidiEventsData
        Dim Low As New MidiEvent(CLng(1), 10.0, &H90, 60, 100) With {.Length = 1}
        Dim High As New MidiEvent(CLng(2), 10.0, &H90, 72, 100) With {.Length = 1}
        Data.MidiEvents.Add(Low)
        Data.MidiEvents.Add(High)

        Dim Strip As New GFMidiTrackEventsCtrl(Project)
        Strip.SourceEvents = Data
        Strip.Automation = New List(Of AutomationClass)
        Strip.ViewBeatPos = 8
        Strip.Rect = New Rectangle(300, 40, 600, 80)
        Strip.PixelsPerBeat = 20
        Container.AddControl(Strip)
        Strip.Resize()
        HookEvents(Strip)

        ' The lowest note sits on the bottom row, the highest on the top one.
        Mouse("MouseDown", 345, 114)
        Mouse("MouseDown", 345, 55)
        Assert.Equal({"move 1", "move 2"}, Raised)

        Assert.True(Strip.SelectEvent(2, True))
        Assert.True(High.Selected)
        Assert.False(Strip.SelectEvent(99, True))
    End Sub

    <Fact>
    Public Sub EffectPanelButtonReportsItsIndex()
        ' As frmMain's designer places it.
        Dim Panel As New GFEffectPanel
        Panel.Title = "Reverb"
        Panel.SelectedButtonIndex = -1
        Panel.Size = New Size(269, 65)
        Dim Clicks As New List(Of Integer)
        AddHandler Panel.ButtonClicked, Sub(Sender, Index)
                                            Assert.Same(Panel, Sender)
                                            Clicks.Add(Index)
                                        End Sub

        ' The five buttons sit in a row at the top right; the first starts at X 75.
        For Each X In {90, 250}
            For Each EventName In {"OnMouseDown", "OnMouseUp"}
                GetType(Control).GetMethod(EventName, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Panel, New Object() {New MouseEventArgs(MouseButtons.Left, 1, X, 10, 0)})
            Next
        Next

        Assert.Equal({0, 4}, Clicks)
        Assert.Equal(4, Panel.SelectedButtonIndex)
    End Sub

End Class
