Imports GUIControls
Imports GUIControls.iAudioChannelDefinitions

''' <summary>
''' The owner-drawn controls on a real GFControlContainer. The mouse reaches them the way the
''' container dispatches it: its own MouseMove, MouseDown, MouseUp and Click handlers, raised through
''' the Panel's On* methods. What a control shows is read back from the container's own paint.
''' </summary>
Public Class GUIControlsTests

    ''' <summary>A container whose mouse and paint entry points the tests can raise.</summary>
    Private Class TestContainer
        Inherits GFControlContainer

        Public Sub New()
            Size = New Size(400, 300)
        End Sub

        ''' <summary>Hover, press, move to each point in turn, release at the last one.</summary>
        Public Sub Drag(ByVal X As Integer, ByVal Y As Integer, ParamArray Points() As Point)
            OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, X, Y, 0))
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0))
            For Each P As Point In Points
                OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, P.X, P.Y, 0))
            Next
            Dim Last As Point = Points(Points.Length - 1)
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, Last.X, Last.Y, 0))
        End Sub

        ''' <summary>A full click, as the container sees it: move, press, release, Click.</summary>
        Public Sub ClickAt(ByVal X As Integer, ByVal Y As Integer, ByVal Button As MouseButtons)
            OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, X, Y, 0))
            OnMouseDown(New MouseEventArgs(Button, 1, X, Y, 0))
            OnMouseUp(New MouseEventArgs(Button, 1, X, Y, 0))
            OnClick(EventArgs.Empty)
        End Sub

        Public Function Render() As Bitmap
            Dim bmp As New Bitmap(Width, Height)
            Using g As Graphics = Graphics.FromImage(bmp)
                OnPaint(New PaintEventArgs(g, ClientRectangle))
            End Using
            Return bmp
        End Function
    End Class

    Private Shared Function Center(ByVal Ctrl As GFControlClass) As Point
        Return New Point(Ctrl.Rect.X + Ctrl.Rect.Width \ 2, Ctrl.Rect.Y + Ctrl.Rect.Height \ 2)
    End Function

    Private Shared Function SameColor(ByVal a As Color, ByVal b As Color) As Boolean
        Return a.ToArgb = b.ToArgb
    End Function

#Region "Faders"
    <Fact>
    Public Sub CommonFader_TakesValueFromKnobDrag_AndDrawsKnobThere()
        Dim con As New TestContainer
        Dim Fader As New GFCommonFader
        Fader.Rect = New Rectangle(10, 10, 40, 200)
        con.AddControl(Fader)
        Dim Changed As New List(Of Single)
        AddHandler Fader.ValueChanged, Sub(s, v) Changed.Add(v)

        ' Knob centre of value 0, then the Y of value 6: the travel of +12..-12 is the area less
        ' the title and value rows and the knob.
        Dim Area As Integer = Fader.Rect.Height - 2 * Fader.TextAreaHeight
        Dim PerUnit As Double = (Area - Fader.FaderHeight) / 24.0
        Dim Y0 As Integer = Fader.Rect.Y + Fader.TextAreaHeight + Fader.FaderHeight \ 2 + CInt(12 * PerUnit)
        Dim X As Integer = Fader.Rect.X + Fader.FaderLineX + 2
        Dim Y6 As Integer = Y0 - CInt(6 * PerUnit)

        con.Drag(X, Y0, New Point(X, Y6))
        Assert.Equal(6.0, Fader.CurValue, 1)
        Assert.Equal(Fader.CurValue, CDbl(Changed.Last), 3)

        ' The knob's centre line is drawn at the new place, not at the old one.
        Using bmp As Bitmap = con.Render()
            Assert.True(SameColor(bmp.GetPixel(X, Y6), Color.DarkSlateBlue))
            Assert.False(SameColor(bmp.GetPixel(X, Y0), Color.DarkSlateBlue))
        End Using

        ' A press beside the knob does not move it.
        con.Drag(X, Y0 + 30, New Point(X, Y0 - 30))
        Assert.Equal(6.0, Fader.CurValue, 1)
    End Sub

    <Fact>
    Public Sub TrimFader_FollowsDragBeyondItsRect_AndFinishesOnRelease()
        Dim con As New TestContainer
        Dim Fader As New GFVerticalFader
        Fader.Rect = New Rectangle(20, 20, 50, 160)
        con.AddControl(Fader)
        Fader.SetTrimMode()
        Dim Finished As Integer
        AddHandler Fader.SelectionFinished, Sub() Finished += 1

        Dim X As Integer = Fader.Rect.X + Fader.FaderCenterX
        Dim Y0 As Integer = Fader.Rect.Y + Fader.FaderCenterY
        ' Dragged far above the fader it stops at +20 dB.
        con.Drag(X, Y0, New Point(X, 0))
        Assert.Equal(20.0, Fader.Value, 1)
        Assert.Equal(1, Finished)

        ' The drag is relative: from the knob at the top back down to where 0 dB was gives 0 dB.
        Dim YTop As Integer = Fader.Rect.Y + Fader.FaderCenterY
        Assert.True(YTop < Y0)
        con.Drag(X, YTop, New Point(X, Y0))
        Assert.Equal(0.0, Fader.Value, 1)
        Assert.Equal(2, Finished)
    End Sub
#End Region

#Region "Pan, volume and pots"
    <Fact>
    Public Sub PanControl_DragMovesByTwoPerWidth_AndClampsAtTheSides()
        Dim con As New TestContainer
        Dim Pan As New GFPanControl
        Pan.Rect = New Rectangle(100, 50, 80, 18)
        con.AddControl(Pan)
        Dim Changed As New List(Of Double)
        AddHandler Pan.ValueChanged, Sub(v) Changed.Add(v)

        Dim C As Point = Center(Pan)
        con.Drag(C.X, C.Y, New Point(C.X + Pan.Rect.Width \ 4, C.Y))
        Assert.Equal(0.5, Pan.Value, 2)
        Assert.Equal(0.5, Changed.Last, 2)

        ' The drag goes on outside the control until the button is released.
        con.Drag(C.X, C.Y, New Point(0, 150))
        Assert.Equal(-1.0, Pan.Value, 2)

        ' The bar runs from the centre to the value: left half lit, right half not.
        Using bmp As Bitmap = con.Render()
            Assert.True(SameColor(bmp.GetPixel(Pan.Rect.X + 3, Pan.Rect.Y + 3), Color.LimeGreen))
            Assert.False(SameColor(bmp.GetPixel(Pan.Rect.Right - 4, Pan.Rect.Y + 3), Color.LimeGreen))
        End Using
    End Sub

    <Fact>
    Public Sub VolumeBar_DragFollowsTheFaderLaw_AndShowsTheBarLength()
        Dim con As New TestContainer
        Dim Vol As New GFHVolumeBar
        Vol.Rect = New Rectangle(20, 100, 100, 18)
        con.AddControl(Vol)
        Vol.Value = 6
        Dim Changed As New List(Of Double)
        AddHandler Vol.ValueChanged, Sub(v) Changed.Add(v)

        ' +6 dB is the full length; half the length is 40 * log10(0.5) + 6 = -6.0 dB.
        Dim C As Point = Center(Vol)
        con.Drag(C.X, C.Y, New Point(C.X - Vol.Rect.Width \ 2, C.Y))
        Assert.Equal(-6.0, Vol.Value, 1)
        Assert.Equal(-6.0, Changed.Last, 1)

        Using bmp As Bitmap = con.Render()
            Dim Back As Color = Vol.BackBrush.Color
            Assert.False(SameColor(bmp.GetPixel(Vol.Rect.X + Vol.Rect.Width \ 2 - 3, Vol.Rect.Y + 2), Back))
            Assert.True(SameColor(bmp.GetPixel(Vol.Rect.X + Vol.Rect.Width \ 2 + 3, Vol.Rect.Y + 2), Back))
        End Using

        ' Dragged to the left end it reads silence.
        con.Drag(C.X, C.Y, New Point(0, C.Y))
        Assert.Equal(GFHVolumeBar.MinValue, Vol.Value)
    End Sub

    <Fact>
    Public Sub PotParameter_DragCoversRangeIn100Px_AndRightClickIsReported()
        Dim con As New TestContainer
        Dim Pot As New GFPotParameter("Mix", "%", 32, 32)
        Pot.Rect = New Rectangle(10, 10, 60, 70)
        Pot.MinValue = 0
        Pot.MaxValue = 200
        con.AddControl(Pot)
        Dim Changed As New List(Of Single)
        Dim RClicks As Integer
        AddHandler Pot.ValueChanged, Sub(s, v) Changed.Add(v)
        AddHandler Pot.RClick, Sub(s) RClicks += 1

        Dim C As Point = Center(Pot)
        con.Drag(C.X, C.Y, New Point(C.X, C.Y - 25))
        Assert.Equal(50.0, Pot.CurValue, 3)
        Assert.Equal(50.0F, Changed.Last, 3)
        con.Drag(C.X, C.Y, New Point(C.X, C.Y + 300))
        Assert.Equal(0.0, Pot.CurValue, 3)

        con.ClickAt(C.X, C.Y, MouseButtons.Right)
        Assert.Equal(1, RClicks)
        Assert.Equal(0.0, Pot.CurValue, 3)
    End Sub
#End Region

#Region "VU meter"
    <Fact>
    Public Sub VUMeter_MapsLevelsToBarHeightByTheFaderLaw()
        Dim con As New TestContainer
        Dim VU As New GFVUMeter
        VU.Rect = New Rectangle(0, 0, 46, 206)
        con.AddControl(VU)
        ' Bars are 3 px inside the meter: 200 px high, bottom at 203.
        Dim Bottom As Integer = VU.Rect.Bottom - 3
        Dim BarHeight As Integer = VU.Rect.Height - 6
        Dim LeftX As Integer = VU.Rect.X + 5
        Dim RightX As Integer = VU.Rect.Right - 5

        ' 0 dB lights 10 ^ (-6 / 40) = 70.8% of the bar; its top part, above -6 dB, is yellow.
        VU.SetValue(0, -100)
        Dim Lit As Integer = CInt(Math.Pow(10, -6 / 40) * BarHeight)
        Using bmp As Bitmap = con.Render()
            Assert.True(SameColor(bmp.GetPixel(LeftX, Bottom - Lit), Color.Yellow))
            Assert.True(SameColor(bmp.GetPixel(LeftX, Bottom - Lit - 2), VU.BackColor))
            Assert.True(SameColor(bmp.GetPixel(LeftX, Bottom - 1), Color.LimeGreen))
            Assert.True(SameColor(bmp.GetPixel(RightX, Bottom - 1), VU.BackColor))
        End Using

        ' +6 dB and above fill the bar up to the top, red above 0 dB.
        VU.SetValue(12, 6)
        Using bmp As Bitmap = con.Render()
            Assert.True(SameColor(bmp.GetPixel(LeftX, Bottom - BarHeight), Color.Red))
            Assert.True(SameColor(bmp.GetPixel(RightX, Bottom - BarHeight), Color.Red))
        End Using
    End Sub
#End Region

#Region "Insert panel"
    ''' <summary>
    ''' Three inserts in a panel inside a GFPanel, as the strip holds it: the container then hands a
    ''' release to the pressed panel and again along the tree under the pointer.
    ''' </summary>
    Private Shared Function NewInsertPanel(ByVal con As TestContainer) As GFInsertPanel
        Dim Area As New GFPanel
        Area.Rect = New Rectangle(5, 5, 200, 150)
        con.AddControl(Area)
        Dim Panel As New GFInsertPanel
        Panel.Rect = New Rectangle(5, 5, 100, 100)
        For Each Name As String In {"Eq", "Compressor", "Reverb"}
            Panel.InsertList.Add(New GFInsertPanel.InsertObj(Name, "id-" & Name, False))
        Next
        Area.AddControl(Panel)
        Return Panel
    End Function

    <Fact>
    Public Sub InsertPanel_DraggingARowReordersTheList_Once()
        Dim con As New TestContainer
        Dim Panel As GFInsertPanel = NewInsertPanel(con)
        Dim OrderChanged As Integer, Bypassed As Integer
        AddHandler Panel.ListOrderChanged, Sub() OrderChanged += 1
        AddHandler Panel.EffectBypassChanged, Sub(id, b) Bypassed += 1

        Dim Row As Integer = Panel.InsertTotalHeight
        Dim X As Integer = Panel.Rect.X + 50
        ' "Eq" is taken from row 0 past row 1 to row 2.
        con.Drag(X, Panel.Rect.Y + Row \ 2, New Point(X, Panel.Rect.Y + Row + Row \ 2), New Point(X, Panel.Rect.Y + 2 * Row + Row \ 2))
        Assert.Equal({"Compressor", "Reverb", "Eq"}, Panel.InsertList.Select(Function(i) i.Name).ToArray())
        Assert.Equal(1, OrderChanged)
        Assert.Equal(0, Bypassed)

        ' A click without movement leaves the order alone.
        con.Drag(X, Panel.Rect.Y + Row \ 2, New Point(X, Panel.Rect.Y + Row \ 2))
        Assert.Equal(1, OrderChanged)
    End Sub

    <Fact>
    Public Sub InsertPanel_BypassBoxTogglesOnlyItsRow_AndRightClicksOpenTheRightMenu()
        Dim con As New TestContainer
        Dim Panel As GFInsertPanel = NewInsertPanel(con)
        Dim Changes As New List(Of KeyValuePair(Of Object, Boolean))
        Dim Menus As New List(Of Object)
        Dim WorkArea As Integer
        AddHandler Panel.EffectBypassChanged, Sub(id, b) Changes.Add(New KeyValuePair(Of Object, Boolean)(id, b))
        AddHandler Panel.EffectShowContextMenu, Sub(id) Menus.Add(id)
        AddHandler Panel.ShowWorkAreaContextMenu, Sub() WorkArea += 1

        Dim Row As Integer = Panel.InsertTotalHeight
        Dim BoxX As Integer = Panel.Rect.X + Row \ 2
        Dim RowY As Integer = Panel.Rect.Y + Row + Row \ 2
        con.ClickAt(BoxX, RowY, MouseButtons.Left)
        Assert.Equal({False, True, False}, Panel.InsertList.Select(Function(i) i.Bypass).ToArray())
        Assert.Equal("id-Compressor", Changes.Single().Key)
        Assert.True(Changes.Single().Value)
        con.ClickAt(BoxX, RowY, MouseButtons.Left)
        Assert.False(Panel.InsertList(1).Bypass)

        ' A click on the name is not a bypass click.
        con.ClickAt(Panel.Rect.X + 60, RowY, MouseButtons.Left)
        Assert.Equal(2, Changes.Count)

        con.ClickAt(Panel.Rect.X + 60, RowY, MouseButtons.Right)
        Assert.Equal("id-Compressor", Menus.Single())
        Assert.Equal(Panel.Rect.X + 60, Panel.MouseUpX)
        con.ClickAt(Panel.Rect.X + 60, Panel.Rect.Y + 3 * Row + 5, MouseButtons.Right)
        Assert.Equal(1, WorkArea)
        Assert.Single(Menus)
    End Sub
#End Region

#Region "Track settings strip"
    <Fact>
    Public Sub TrackEditSettings_ModeButtonCycles_SizeButtonsReportTheirSize()
        Dim con As New TestContainer
        Dim Strip As New GFTrackEditSettingsCtrl
        Strip.Rect = New Rectangle(0, 0, 66, 60)
        con.AddControl(Strip)
        Strip.SetEditMode(GFTrackEditSettingsCtrl.EditModeENUM.Locked)
        Dim Modes As New List(Of GFTrackEditSettingsCtrl.EditModeENUM)
        Dim Sizes As New List(Of GFTrackEditSettingsCtrl.NewSizeEnum)
        Dim Clicks As Integer
        AddHandler Strip.ChangeEditMode, Sub(s, m) Modes.Add(m)
        AddHandler Strip.ChangeViewSize, Sub(s, n) Sizes.Add(n)
        AddHandler Strip.Clicked, Sub(s, b) Clicks += 1

        Dim Buttons As List(Of GFButton) = Strip.GetChildControls().OfType(Of GFButton)().ToList()
        ' After Locked the mode comes round to Auto, then Events.
        Dim ModeButton As GFButton = Buttons.Single(Function(b) b.Text = "Locked")
        con.ClickAt(Center(ModeButton).X, Center(ModeButton).Y, MouseButtons.Left)
        con.ClickAt(Center(ModeButton).X, Center(ModeButton).Y, MouseButtons.Left)
        Assert.Equal({GFTrackEditSettingsCtrl.EditModeENUM.Auto, GFTrackEditSettingsCtrl.EditModeENUM.Events}, Modes.ToArray())
        ' The buttons S, M, L, H stand for the sizes in that order.
        Dim Large As GFButton = Buttons.Single(Function(b) b.Text = "L")
        con.ClickAt(Center(Large).X, Center(Large).Y, MouseButtons.Left)
        Assert.Equal(GFTrackEditSettingsCtrl.NewSizeEnum.Large, Sizes.Single())
        Assert.Equal(0, Clicks)

        con.ClickAt(Strip.Rect.X + 33, Strip.Rect.Bottom - 4, MouseButtons.Left)
        Assert.Equal(1, Clicks)
    End Sub
#End Region

#Region "Aux panel"
    <Fact>
    Public Sub AuxPanel_PotCoversMinus42ToPlus6dB_AndWritesTheLevelBack()
        Dim con As New TestContainer
        Dim Aux As New GFAuxPanel
        Aux.Rect.Offset(10, 10)
        Aux.AuxData = New AuxDataClass With {.ID = "aux1", .Name = "Reverb", .Level = -18}
        con.AddControl(Aux)
        Aux.Update()
        Dim Changed As New List(Of Object)
        AddHandler Aux.SettingsChanged, Sub(id) Changed.Add(id)

        ' The pot sits at the panel's left, under the title.
        Dim Pot As GFControlClass = Aux.GetChildControls().OfType(Of GFPotCtrl)().Single()
        Assert.Equal(0.5, CType(Pot, GFPotCtrl).Value, 3)
        Dim C As Point = Center(Pot)

        con.Drag(C.X, C.Y, New Point(C.X, C.Y - 200))
        Assert.Equal(6.0, Aux.AuxData.Level, 1)
        con.Drag(C.X, C.Y, New Point(C.X, C.Y + 400))
        Assert.Equal(-42.0, Aux.AuxData.Level, 1)
        ' A quarter turn up from the bottom is 48 / 4 = 12 dB higher.
        con.Drag(C.X, C.Y, New Point(C.X, C.Y - 25))
        Assert.Equal(-30.0, Aux.AuxData.Level, 1)
        Assert.Equal({"aux1", "aux1", "aux1"}, Changed.ToArray())
    End Sub
#End Region

End Class
