Imports AudioEngine
Imports GUIControls

''' <summary>
''' The strip of one channel on the track editor's timeline. It draws the grid, the brush area, the
''' events of SourceEvents and the channel's automation, and tells its host (frmTrackEditor) through
''' the iGFTrackEventCtrl events when a drag, a selection or a context menu starts. The host does
''' the drags itself and only hands the preview offsets (MoveHorizonal_AddBeats, FadeIn_AddBeats...)
''' back to the strip, which applies them to the selected events in UpdateEvents.
''' Coordinates in raised events are container coordinates, except evAutomationLineRightClick,
''' whose X and Y are relative to the strip.
''' </summary>
Public MustInherit Class GFTrackEventsCtrlParentClass
    Inherits GFControlClass
    Implements iGFTrackEventCtrl

    Public Enum TrackEditorModeENUM
        Standard
        Brush
    End Enum

    ''' <summary>
    ''' The beat range painted with the brush tool. Start and End equal (0 and 0 after Clear) means
    ''' no area.
    ''' </summary>
    Public Structure BrushAreaStruct
        Public StartBeatN As Double
        Public EndBeatN As Double

        Public ReadOnly Property Empty() As Boolean
            Get
                Return EndBeatN <= StartBeatN
            End Get
        End Property

        Public Sub Clear()
            StartBeatN = 0
            EndBeatN = 0
        End Sub
    End Structure

#Region "Events"
    Public Event evClearSelection() Implements iGFTrackEventCtrl.evClearSelection
    Public Event evSelectionChanged(ByVal Sender As Object, ByVal SelectedEvent As Object) Implements iGFTrackEventCtrl.evSelectionChanged
    Public Event evRightClicked(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evRightClicked
    Public Event evStartBrush(ByVal Sender As Object, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evStartBrush
    Public Event evStartSelection(ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evStartSelection
    Public Event evStartMove(ByVal Sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evStartMove
    Public Event evStartResizeLeft(ByVal Sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evStartResizeLeft
    Public Event evStartResizeRight(ByVal Sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evStartResizeRight
    Public Event evClickPlaybackCursor(ByVal Sender As Object, ByVal X As Integer) Implements iGFTrackEventCtrl.evClickPlaybackCursor
    Public Event evPaintGrid(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal e As System.Windows.Forms.PaintEventArgs) Implements iGFTrackEventCtrl.evPaintGrid
    Public Event evStartFadeIn(ByVal Sender As GFWaveformCtrl, ByVal X As Integer) Implements iGFTrackEventCtrl.evStartFadeIn
    Public Event evStartFadeOut(ByVal Sender As GFWaveformCtrl, ByVal X As Integer) Implements iGFTrackEventCtrl.evStartFadeOut
    Public Event evStartAutomationMove(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal PointID As Long, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evStartAutomationMove
    Public Event evAutomationPointRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal AutomationID As Long, ByVal PointID As Long) Implements iGFTrackEventCtrl.evAutomationPointRightClick
    Public Event evAutomationLineRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal AutomationID As Long, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evAutomationLineRightClick
    Public Event evGridRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evGridRightClick
#End Region

#Region "Declarations"
    ''' <summary>
    ''' The cursor shown over the strips. The track editor sets the copy cursor here while events are
    ''' moved in copy mode.
    ''' </summary>
    Public Shared DefaultCursor As Cursor = Cursors.Default

    Protected wProject As ProjectClass

    Public Mode As TrackEditorModeENUM
    Public BrushArea As BrushAreaStruct

    Public SourceChannelID As Long
    ''' <summary>
    ''' AudioEventsData for audio channels, MidiEventsData for MIDI channels.
    ''' </summary>
    Public SourceEvents As iEventsCommonFunctions
    Public Automation As List(Of AutomationClass)
    Public AutomationEditor As GFAutomationEditor

    Public ViewBeatPos As Double
    Public PixelsPerBeat As Integer = GUIControls.DPI.ScaleX(16)

    Public EventsColor As Color = Color.DodgerBlue
    Public EventsEditable As Boolean = True
    Public AutomationEditable As Boolean = True

    ''' <summary>
    ''' Preview offsets in beats, applied to the selected events by UpdateEvents while the host drags.
    ''' </summary>
    Public MoveHorizonal_AddBeats As Double
    Public ResizeLeft_AddBeats As Double
    Public ResizeRight_AddBeats As Double
    Public FadeIn_AddBeats As Double
    Public FadeOut_AddBeats As Double
    ''' <summary>
    ''' While moving in copy mode the selected events are drawn both in place and at the new position.
    ''' </summary>
    Public Move_CopyMode As Boolean
    Public Highlight_Selected As Boolean

    Protected BackBrush As New SolidBrush(Color.White)
    Protected BrushAreaBrush As New SolidBrush(Color.FromArgb(70, Color.SteelBlue))
    Protected SeparatorPen As New Pen(Color.LightGray)
#End Region

    Public Sub New(ByVal Project As ProjectClass)
        MyBase.New()
        wProject = Project
        Name = "TrackEvents"
        AutomationEditor = New GFAutomationEditor(Me)
    End Sub

    Public ReadOnly Property Project() As ProjectClass
        Get
            Return wProject
        End Get
    End Property

    ''' <summary>
    ''' True when at least one of the channel's automations is shown.
    ''' </summary>
    Public ReadOnly Property AutomationVisible() As Boolean
        Get
            If Automation Is Nothing Then Return False
            For Each wAuto As AutomationClass In Automation
                If wAuto.Visible Then Return True
            Next
            Return False
        End Get
    End Property

#Region "Beats and pixels"
    ''' <summary>
    ''' X on the container of a beat. With Rect.X 300, 20 pixels per beat and the view at beat 8,
    ''' beat 10 is at X 340.
    ''' </summary>
    Public Function BeatToPixel(ByVal BeatN As Double) As Integer
        Return Rect.X + CInt((BeatN - ViewBeatPos) * PixelsPerBeat)
    End Function

    Public Function PixelToBeat(ByVal X As Integer) As Double
        If PixelsPerBeat <= 0 Then Return ViewBeatPos
        Return ViewBeatPos + (X - Rect.X) / PixelsPerBeat
    End Function

    ''' <summary>
    ''' X of a beat counted from beat 0 rather than from the view, as the host's selection box is.
    ''' </summary>
    Protected Function BeatToContentX(ByVal BeatN As Double) As Integer
        Return Rect.X + CInt(BeatN * PixelsPerBeat)
    End Function
#End Region

#Region "Members for the children"
    ''' <summary>
    ''' Every event object (WaveEventClass or MidiEvent) drawn on the strip.
    ''' </summary>
    Protected MustOverride Function GetEventsList() As IList
    Protected MustOverride Function GetEventID(ByVal Ev As Object) As Long
    Protected MustOverride Function GetEventSelected(ByVal Ev As Object) As Boolean
    Protected MustOverride Sub SetEventSelected(ByVal Ev As Object, ByVal Value As Boolean)
    ''' <summary>
    ''' The event's place in content coordinates (X from beat 0), as SelectEvents compares it.
    ''' </summary>
    Protected MustOverride Function GetEventContentRect(ByVal Ev As Object) As Rectangle
    ''' <summary>
    ''' The event drawn by the strip itself under the point, or Nothing. Events drawn by child
    ''' controls take their own mouse input.
    ''' </summary>
    Protected MustOverride Function GetEventAt(ByVal X As Integer, ByVal Y As Integer) As Object

    ''' <summary>
    ''' Rebuilds what is drawn from SourceEvents, the view and the preview offsets.
    ''' </summary>
    Public MustOverride Sub UpdateEvents()

    Public Overridable Sub UpdateRecordingEvents()
    End Sub

    Public Overridable Sub RemoveRecordingEvents()
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Called by the host after Rect changed.
    ''' </summary>
    Public Sub Resize()
        AutomationEditor.Rect = Me.Rect
        UpdateEvents()
    End Sub

    ''' <summary>
    ''' A strip not yet placed in a container has nothing to invalidate.
    ''' </summary>
    Public Overrides Sub Redraw()
        If Me.ParentControl Is Nothing Then Exit Sub
        MyBase.Redraw()
    End Sub

    ''' <summary>
    ''' Deselects every event and automation point of the channel.
    ''' </summary>
    Public Sub ClearSelection()
        If SourceEvents IsNot Nothing Then SourceEvents.ClearSelection()
        If Automation IsNot Nothing Then
            For Each wAuto As AutomationClass In Automation
                For Each wPoint In wAuto.Points
                    wPoint.Selected = False
                Next
            Next
        End If
        UpdateEvents()
        Redraw()
    End Sub

    ''' <summary>
    ''' Returns False when the event is not on this channel.
    ''' </summary>
    Public Function SelectEvent(ByVal EventID As Long, ByVal Selected As Boolean) As Boolean
        If SourceEvents Is Nothing Then Return False
        Dim Ev As Object = SourceEvents.GetEvent(EventID)
        If Ev Is Nothing Then Return False

        SetEventSelected(Ev, Selected)
        UpdateEvents()
        Redraw()
        Return True
    End Function

    ''' <summary>
    ''' Selects what the box touches. SelRect is in content coordinates: X counted from beat 0 (the
    ''' host adds ViewBeatPos * PixelsPerBeat), Y on the container. Shift adds to the selection,
    ''' Control toggles, no modifier replaces it. Automation points are selected too when the
    ''' automation is shown and editable.
    ''' </summary>
    Public Sub SelectEvents(ByVal SelRect As Rectangle, ByVal Modifiers As ConsoleModifiers, ByVal RaiseSelectionEvent As Boolean)
        Dim Changed As Boolean = False

        If EventsEditable Then
            For Each Ev As Object In GetEventsList()
                Dim Inside As Boolean = GetEventContentRect(Ev).IntersectsWith(SelRect)
                Dim wSelected As Boolean = GetEventSelected(Ev)
                Dim NewSelected As Boolean = wSelected

                If Modifiers = ConsoleModifiers.Shift Then
                    If Inside Then NewSelected = True
                ElseIf Modifiers = ConsoleModifiers.Control Then
                    If Inside Then NewSelected = Not wSelected
                Else
                    NewSelected = Inside
                End If

                If NewSelected <> wSelected Then
                    SetEventSelected(Ev, NewSelected)
                    Changed = True
                End If
            Next
        End If

        If AutomationEditable AndAlso AutomationVisible Then
            ' Points are compared on screen, so the box is brought back to the view.
            Dim ScreenRect As Rectangle = SelRect
            ScreenRect.Offset(-CInt(ViewBeatPos * PixelsPerBeat), 0)
            If AutomationEditor.SelectPoints(ScreenRect, Modifiers) Then Changed = True
        End If

        If Changed Then
            UpdateEvents()
            Redraw()
            If RaiseSelectionEvent Then RaiseEvent evSelectionChanged(Me, Nothing)
        End If
    End Sub
#End Region

#Region "Mouse handling"
    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Function Preview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        If Mode <> TrackEditorModeENUM.Standard Then Return False
        If Not (AutomationEditable AndAlso AutomationVisible) Then Return False

        AutomationEditor.Rect = Me.Rect
        Dim wAuto As AutomationClass = Nothing
        Dim wPoint As AutomationClass.AutomationPointClass = Nothing

        If AutomationEditor.HitTestPoint(e.X, e.Y, wAuto, wPoint) Then
            If e.Button = MouseButtons.Left Then
                Dim Modifiers As Keys = Control.ModifierKeys
                If (Modifiers And Keys.Control) = Keys.Control Then
                    wPoint.Selected = Not wPoint.Selected
                ElseIf (Modifiers And Keys.Shift) = Keys.Shift Then
                    wPoint.Selected = True
                ElseIf Not wPoint.Selected Then
                    ' A press on an unselected point starts a new selection with only that point.
                    RaiseEvent evClearSelection()
                    wPoint.Selected = True
                End If
                Redraw()
                RaiseEvent evStartAutomationMove(Me, wPoint.ID, e.X, e.Y)
            End If
            ' The right button is answered on mouse up.
            Return True
        End If

        ' A right press on the line is answered on mouse up as well.
        If e.Button = MouseButtons.Right AndAlso AutomationEditor.HitTestLine(e.X, e.Y, wAuto) Then Return True

        Return False
    End Function

    Public Overrides Function Preview_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        If e Is Nothing Then Return False
        If Mode <> TrackEditorModeENUM.Standard Then Return False
        If Not (AutomationEditable AndAlso AutomationVisible) Then Return False

        AutomationEditor.Rect = Me.Rect
        Dim wAuto As AutomationClass = Nothing
        Dim wPoint As AutomationClass.AutomationPointClass = Nothing

        If AutomationEditor.HitTestPoint(e.X, e.Y, wAuto, wPoint) Then
            If e.Button = MouseButtons.Right Then
                If Not wPoint.Selected Then
                    RaiseEvent evClearSelection()
                    wPoint.Selected = True
                    Redraw()
                End If
                RaiseEvent evAutomationPointRightClick(Me, wAuto.ID, wPoint.ID)
            End If
            Return True
        End If

        If e.Button = MouseButtons.Right AndAlso AutomationEditor.HitTestLine(e.X, e.Y, wAuto) Then
            RaiseEvent evAutomationLineRightClick(Me, wAuto.ID, e.X - Rect.X, e.Y - Rect.Y)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' A press that no child and no automation point took: brush, an event drawn by the strip
    ''' itself, or the start of a selection box.
    ''' </summary>
    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub

        If Mode = TrackEditorModeENUM.Brush Then
            RaiseEvent evStartBrush(Me, e.X, e.Y)
            Exit Sub
        End If

        Dim Ev As Object = GetEventAt(e.X, e.Y)
        If Ev IsNot Nothing AndAlso EventsEditable Then
            Event_MouseDown(Ev, GFWaveformCtrl.HitZoneENUM.Body, e, Nothing)
        Else
            RaiseEvent evStartSelection(e.X, e.Y)
        End If
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim wContainer As GFControlContainer = FindContainer()
        If wContainer IsNot Nothing AndAlso wContainer.Cursor IsNot DefaultCursor Then wContainer.Cursor = DefaultCursor
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e Is Nothing Then Exit Sub

        If e.Button = MouseButtons.Left Then
            If Mode = TrackEditorModeENUM.Brush Then
                RaiseEvent evClickPlaybackCursor(Me, e.X)
                Exit Sub
            End If

            Dim Ev As Object = GetEventAt(e.X, e.Y)
            If Ev IsNot Nothing Then
                Event_Click(Ev)
            Else
                ' A click on an empty place of the strip clears the selection (unless a modifier is
                ' held) and moves the playback cursor there.
                If (Control.ModifierKeys And (Keys.Control Or Keys.Shift)) = Keys.None Then RaiseEvent evClearSelection()
                RaiseEvent evClickPlaybackCursor(Me, e.X)
            End If

        ElseIf e.Button = MouseButtons.Right Then
            Dim Ev As Object = GetEventAt(e.X, e.Y)
            If Ev IsNot Nothing Then
                Event_RightClick(Ev, e)
            Else
                RaiseEvent evGridRightClick(Me, e.X, e.Y)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A press on an event: the host starts the drag that the zone asks for. Selection changes only
    ''' on mouse up (Event_Click), so a drag of an already selected event moves the whole selection.
    ''' </summary>
    Friend Sub Event_MouseDown(ByVal Ev As Object, ByVal Zone As GFWaveformCtrl.HitZoneENUM, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal WaveCtrl As GFWaveformCtrl)
        If e.Button <> MouseButtons.Left Then Exit Sub

        If Mode = TrackEditorModeENUM.Brush Then
            RaiseEvent evStartBrush(Me, e.X, e.Y)
            Exit Sub
        End If

        If Not EventsEditable Then
            RaiseEvent evStartSelection(e.X, e.Y)
            Exit Sub
        End If

        Dim EventID As Long = GetEventID(Ev)
        Select Case Zone
            Case GFWaveformCtrl.HitZoneENUM.FadeIn
                RaiseEvent evStartFadeIn(WaveCtrl, e.X)
            Case GFWaveformCtrl.HitZoneENUM.FadeOut
                RaiseEvent evStartFadeOut(WaveCtrl, e.X)
            Case GFWaveformCtrl.HitZoneENUM.ResizeLeft
                RaiseEvent evStartResizeLeft(Me, EventID, e.X, e.Y)
            Case GFWaveformCtrl.HitZoneENUM.ResizeRight
                RaiseEvent evStartResizeRight(Me, EventID, e.X, e.Y)
            Case Else
                RaiseEvent evStartMove(Me, EventID, e.X, e.Y)
        End Select
    End Sub

    ''' <summary>
    ''' Control toggles the event, Shift adds it, a plain click selects only this event.
    ''' </summary>
    Friend Sub Event_Click(ByVal Ev As Object)
        Dim Modifiers As Keys = Control.ModifierKeys

        If (Modifiers And Keys.Control) = Keys.Control Then
            SetEventSelected(Ev, Not GetEventSelected(Ev))
        ElseIf (Modifiers And Keys.Shift) = Keys.Shift Then
            SetEventSelected(Ev, True)
        Else
            RaiseEvent evClearSelection()
            SetEventSelected(Ev, True)
        End If

        UpdateEvents()
        Redraw()
        RaiseEvent evSelectionChanged(Me, Ev)
    End Sub

    ''' <summary>
    ''' The menu acts on the selection, so an unselected event becomes the only selected one first.
    ''' </summary>
    Friend Sub Event_RightClick(ByVal Ev As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not GetEventSelected(Ev) Then
            RaiseEvent evClearSelection()
            SetEventSelected(Ev, True)
            UpdateEvents()
            Redraw()
            RaiseEvent evSelectionChanged(Me, Ev)
        End If
        RaiseEvent evRightClicked(Me, GetEventID(Ev), e.X, e.Y)
    End Sub
#End Region

#Region "Painting"
    ''' <summary>
    ''' Background, the host's grid and the brush area. Events are painted by the children and by
    ''' PaintEvents; automation and previews by Handler_PaintForeground.
    ''' </summary>
    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        g.SetClip(Rect, Drawing2D.CombineMode.Intersect)

        g.FillRectangle(BackBrush, Rect)

        RaiseEvent evPaintGrid(Me, e)

        If Mode = TrackEditorModeENUM.Brush AndAlso Not BrushArea.Empty Then
            Dim X1 As Integer = BeatToPixel(BrushArea.StartBeatN)
            Dim X2 As Integer = BeatToPixel(BrushArea.EndBeatN)
            g.FillRectangle(BrushAreaBrush, New Rectangle(X1, Rect.Y, Math.Max(1, X2 - X1), Rect.Height))
        End If

        g.DrawLine(SeparatorPen, Rect.X, Rect.Bottom - 1, Rect.Right, Rect.Bottom - 1)

        PaintEvents(g)

        Return False
    End Function

    ''' <summary>
    ''' Events that the strip draws itself (MIDI notes). Audio events are child controls.
    ''' </summary>
    Protected Overridable Sub PaintEvents(ByVal g As Graphics)
    End Sub

    Public Overrides Sub Handler_PaintForeground(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        e.Graphics.ResetTransform()
        e.Graphics.SetClip(Rect, Drawing2D.CombineMode.Replace)
        e.Graphics.IntersectClip(e.ClipRectangle)

        PaintPreview(e.Graphics)

        If AutomationVisible Then
            AutomationEditor.Rect = Me.Rect
            AutomationEditor.Handler_Paint(sender, e)
        End If

        ResetClip(e.Graphics)
    End Sub

    ''' <summary>
    ''' Drag previews drawn over the events (recordings, events moved in from another track).
    ''' </summary>
    Protected Overridable Sub PaintPreview(ByVal g As Graphics)
    End Sub

    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        ' The host sets Rect in pixels already (it scales the heights itself), so only the pens are
        ' scaled.
        SeparatorPen.Width = GUIControls.DPI.ScaleX(1)
    End Sub

    Public Overrides Sub Handler_OffsetRectangle(ByVal addX As Integer, ByVal addY As Integer)
        AutomationEditor.Rect.Offset(addX, addY)
    End Sub
#End Region

End Class
