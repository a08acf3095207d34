Imports AudioEngine
Imports GUIControls

''' <summary>
''' The automation of one channel drawn over its track strip (the Owner). It shares the Owner's Rect
''' and view; the Owner paints it last and asks it which point or line lies under the mouse.
''' Value 1 is at the top edge and 0 at the bottom. Point 0 of each automation is never drawn or
''' moved, point 1 (beat 0) moves only in value, as EditAutomationClass.MoveSelectedPoints does.
''' While the host drags, the Move* fields hold the preview of the selected points.
''' </summary>
Public Class GFAutomationEditor
    Inherits GFControlClass

    ''' <summary>
    ''' A beat range covered by selected audio clips being moved. Points inside the range are
    ''' carried by the clips, unselected points that the moved range lands on are dropped.
    ''' </summary>
    Public Class MovePointZone
        Public BeatN1 As Double
        Public BeatN2 As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal BeatN1 As Double, ByVal BeatN2 As Double)
            Me.BeatN1 = BeatN1
            Me.BeatN2 = BeatN2
        End Sub

        ''' <summary>
        ''' True when the point lies in the zone once the zone is shifted by AddBeats. Both ends are
        ''' inclusive: zone 4..8 shifted by 2 holds beats 6 to 10.
        ''' </summary>
        Public Function PointIsInsideZone(ByVal PointBeatN As Double, ByVal AddBeats As Double) As Boolean
            Return PointBeatN >= BeatN1 + AddBeats AndAlso PointBeatN <= BeatN2 + AddBeats
        End Function

        ''' <summary>
        ''' Turns ZoneStartSel/ZoneEndSel point pairs into zones sorted by start. Overlapping or
        ''' touching ranges join: 0..4 and 2..6 give one zone 0..6. Points with other flags are
        ''' ignored.
        ''' </summary>
        Public Shared Function GenerateZoneList(ByVal ZonePoints As List(Of AutomationClass.AutomationPointClass)) As List(Of MovePointZone)
            Dim Result As New List(Of MovePointZone)
            If ZonePoints Is Nothing Then Return Result

            Dim Sorted As New List(Of AutomationClass.AutomationPointClass)
            For Each wPoint In ZonePoints
                If wPoint.Flag = AutomationClass.AutomationPointClass.AutoPointFlagENUM.ZoneStartSel OrElse
                   wPoint.Flag = AutomationClass.AutomationPointClass.AutoPointFlagENUM.ZoneEndSel Then
                    Sorted.Add(wPoint)
                End If
            Next

            ' By beat; at the same beat starts come before ends, so touching zones join.
            Sorted.Sort(Function(a, b)
                            If a.BeatN < b.BeatN Then Return -1
                            If a.BeatN > b.BeatN Then Return 1
                            If a.Flag = b.Flag Then Return 0
                            If a.Flag = AutomationClass.AutomationPointClass.AutoPointFlagENUM.ZoneStartSel Then Return -1
                            Return 1
                        End Function)

            Dim Depth As Integer = 0
            Dim Current As MovePointZone = Nothing
            For Each wPoint In Sorted
                If wPoint.Flag = AutomationClass.AutomationPointClass.AutoPointFlagENUM.ZoneStartSel Then
                    If Depth = 0 Then Current = New MovePointZone(wPoint.BeatN, wPoint.BeatN)
                    Depth += 1
                ElseIf Depth > 0 Then
                    Depth -= 1
                    If Depth = 0 Then
                        Current.BeatN2 = wPoint.BeatN
                        Result.Add(Current)
                        Current = Nothing
                    End If
                End If
            Next

            Return Result
        End Function
    End Class

#Region "Declarations"
    Public Owner As GFTrackEventsCtrlParentClass

    ''' <summary>
    ''' Set by the host while audio clips are moved; Nothing otherwise.
    ''' </summary>
    Public MovePointZones As List(Of MovePointZone)
    Public MoveHorizonal_AddBeats As Double
    Public MoveVertical_DifValue As Double
    ''' <summary>
    ''' The point whose value caption is shown while it is dragged; 0 for none.
    ''' </summary>
    Public MoveVertical_CaptionPointID As Long
    Public Move_CopyMode As Boolean

    Private PointSize As Integer = GUIControls.DPI.ScaleX(6)
    Private HitTolerance As Integer = GUIControls.DPI.ScaleX(4)
    Private LineWidth As Single = 1.5!
    Private CaptionFont As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)

    ''' <summary>
    ''' A point as drawn, with the preview applied.
    ''' </summary>
    Private Structure ShownPoint
        Public X As Integer
        Public Y As Integer
        Public Value As Double
        Public Point As AutomationClass.AutomationPointClass
        Public Selected As Boolean
    End Structure
#End Region

    Public Sub New(ByVal Owner As GFTrackEventsCtrlParentClass)
        MyBase.New()
        Me.Owner = Owner
        Name = "AutomationEditor"
    End Sub

#Region "Geometry"
    Private Function ValueToY(ByVal Value As Double) As Integer
        Return Rect.Bottom - CInt(Value * Rect.Height)
    End Function

    ''' <summary>
    ''' The points of one automation as they are drawn: sorted by X, hidden points left out, and the
    ''' originals kept in copy mode.
    ''' </summary>
    Private Function GetShownPoints(ByVal wAuto As AutomationClass) As List(Of ShownPoint)
        Dim Result As New List(Of ShownPoint)
        Dim Zones As List(Of MovePointZone) = MovePointZones
        Dim ZoneShift As Double = MoveHorizonal_AddBeats

        ' As MoveSelectedPointsAudioClip does, a left shift stops at beat 0.
        If Zones IsNot Nothing AndAlso Zones.Count > 0 AndAlso ZoneShift < -Zones(0).BeatN1 Then ZoneShift = -Zones(0).BeatN1

        For I As Integer = 1 To wAuto.Points.Count - 1
            Dim wPoint As AutomationClass.AutomationPointClass = wAuto.Points(I)
            Dim BeatN As Double = wPoint.BeatN
            Dim Value As Double = wPoint.Value

            If I = 1 Then BeatN = Math.Max(BeatN, 0)

            If wPoint.Selected Then
                If Move_CopyMode AndAlso I > 1 Then
                    Result.Add(MakeShownPoint(wPoint, BeatN, Value, False))
                End If
                If I > 1 Then BeatN += ZoneShift
                Value = Util.FixBound(Value + MoveVertical_DifValue, 0.0, 1.0)
            ElseIf Zones IsNot Nothing AndAlso I > 1 Then
                Dim Hidden As Boolean = False
                For Each Zone In Zones
                    If Zone.PointIsInsideZone(BeatN, ZoneShift) Then Hidden = True : Exit For
                Next
                If Hidden Then Continue For
            End If

            Result.Add(MakeShownPoint(wPoint, BeatN, Value, wPoint.Selected))
        Next

        Result.Sort(Function(a, b) a.X.CompareTo(b.X))
        Return Result
    End Function

    Private Function MakeShownPoint(ByVal wPoint As AutomationClass.AutomationPointClass, ByVal BeatN As Double, ByVal Value As Double, ByVal Selected As Boolean) As ShownPoint
        Dim P As New ShownPoint
        P.X = Owner.BeatToPixel(BeatN)
        P.Y = ValueToY(Value)
        P.Value = Value
        P.Point = wPoint
        P.Selected = Selected
        Return P
    End Function

    ''' <summary>
    ''' Y of the automation line at X, or Nothing left of its first point.
    ''' </summary>
    Private Function GetLineY(ByVal Shown As List(Of ShownPoint), ByVal X As Integer) As Integer?
        If Shown.Count = 0 OrElse X < Shown(0).X Then Return Nothing
        For I As Integer = 0 To Shown.Count - 2
            Dim P1 As ShownPoint = Shown(I), P2 As ShownPoint = Shown(I + 1)
            If X >= P1.X AndAlso X <= P2.X Then
                If P2.X = P1.X Then Return P2.Y
                Return CInt(P1.Y + (P2.Y - P1.Y) * (X - P1.X) / (P2.X - P1.X))
            End If
        Next
        ' After the last point the value holds.
        Return Shown(Shown.Count - 1).Y
    End Function

    Private Iterator Function VisibleAutomations() As IEnumerable(Of AutomationClass)
        If Owner.Automation Is Nothing Then Return
        ' The last one is drawn on top, so it is hit first.
        For I As Integer = Owner.Automation.Count - 1 To 0 Step -1
            If Owner.Automation(I).Visible Then Yield Owner.Automation(I)
        Next
    End Function
#End Region

#Region "Hit testing and selection"
    ''' <summary>
    ''' The point within a few pixels of (X, Y), in container coordinates.
    ''' </summary>
    Public Function HitTestPoint(ByVal X As Integer, ByVal Y As Integer, ByRef HitAutomation As AutomationClass, ByRef HitPoint As AutomationClass.AutomationPointClass) As Boolean
        For Each wAuto As AutomationClass In VisibleAutomations()
            For Each P As ShownPoint In GetShownPoints(wAuto)
                If Math.Abs(P.X - X) <= HitTolerance AndAlso Math.Abs(P.Y - Y) <= HitTolerance Then
                    HitAutomation = wAuto
                    HitPoint = P.Point
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    Public Function HitTestLine(ByVal X As Integer, ByVal Y As Integer, ByRef HitAutomation As AutomationClass) As Boolean
        For Each wAuto As AutomationClass In VisibleAutomations()
            Dim LineY As Integer? = GetLineY(GetShownPoints(wAuto), X)
            If LineY.HasValue AndAlso Math.Abs(LineY.Value - Y) <= HitTolerance Then
                HitAutomation = wAuto
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Selects the points inside ScreenRect (container coordinates), with the same modifiers as
    ''' GFTrackEventsCtrlParentClass.SelectEvents. Returns True when a selection changed.
    ''' </summary>
    Public Function SelectPoints(ByVal ScreenRect As Rectangle, ByVal Modifiers As ConsoleModifiers) As Boolean
        Dim Changed As Boolean = False
        For Each wAuto As AutomationClass In VisibleAutomations()
            For Each P As ShownPoint In GetShownPoints(wAuto)
                Dim Inside As Boolean = ScreenRect.Contains(P.X, P.Y)
                Dim NewSelected As Boolean = P.Point.Selected
                If Modifiers = ConsoleModifiers.Shift Then
                    If Inside Then NewSelected = True
                ElseIf Modifiers = ConsoleModifiers.Control Then
                    If Inside Then NewSelected = Not P.Point.Selected
                Else
                    NewSelected = Inside
                End If
                If NewSelected <> P.Point.Selected Then
                    P.Point.Selected = NewSelected
                    Changed = True
                End If
            Next
        Next
        Return Changed
    End Function
#End Region

#Region "Painting"
    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        Dim OldSmoothing = g.SmoothingMode
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        ' Drawn from the first to the last, so the last is on top.
        Dim List As New List(Of AutomationClass)(VisibleAutomations())
        List.Reverse()

        For Each wAuto As AutomationClass In List
            Dim Shown As List(Of ShownPoint) = GetShownPoints(wAuto)
            If Shown.Count = 0 Then Continue For

            Using LinePen As New Pen(wAuto.Color, LineWidth), PointBrush As New SolidBrush(wAuto.Color)
                For I As Integer = 0 To Shown.Count - 2
                    g.DrawLine(LinePen, Shown(I).X, Shown(I).Y, Shown(I + 1).X, Shown(I + 1).Y)
                Next
                Dim Last As ShownPoint = Shown(Shown.Count - 1)
                If Last.X < Rect.Right Then g.DrawLine(LinePen, Last.X, Last.Y, Rect.Right, Last.Y)

                Dim Half As Integer = PointSize \ 2
                For Each P As ShownPoint In Shown
                    If P.X < Rect.X - PointSize OrElse P.X > Rect.Right + PointSize Then Continue For
                    Dim PointRect As New Rectangle(P.X - Half, P.Y - Half, PointSize, PointSize)
                    If P.Selected Then
                        g.FillRectangle(PointBrush, PointRect)
                    Else
                        g.FillRectangle(Brushes.White, PointRect)
                    End If
                    g.DrawRectangle(LinePen, PointRect)

                    If MoveVertical_CaptionPointID <> 0 AndAlso P.Point.ID = MoveVertical_CaptionPointID AndAlso P.Selected Then
                        PaintCaption(g, wAuto, P)
                    End If
                Next
            End Using
        Next

        g.SmoothingMode = OldSmoothing
        Return False
    End Function

    Private Sub PaintCaption(ByVal g As Graphics, ByVal wAuto As AutomationClass, ByVal P As ShownPoint)
        Dim Caption As String
        If Owner.Project IsNot Nothing Then
            Caption = Owner.Project.Edit.Automation.GetAutomationValueCaption(wAuto, P.Value)
        Else
            Caption = Format(P.Value, "0.00")
        End If
        ' Above the point, or below it when the point is near the top edge.
        Dim TextY As Integer = P.Y - PointSize - CaptionFont.Height
        If TextY < Rect.Y Then TextY = P.Y + PointSize
        g.DrawString(Caption, CaptionFont, Brushes.Black, P.X + PointSize, TextY)
    End Sub

    ''' <summary>
    ''' The editor is never added to a container; its sizes are scaled when it is created.
    ''' </summary>
    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
    End Sub
#End Region

#Region "Mouse (the Owner routes the mouse through the hit tests)"
    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
#End Region

End Class
