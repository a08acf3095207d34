' A vertical level control: a left-button drag up or down changes a Double value, and the value is
' drawn as a column of 21 bars inside a cut-corner border. MouseDown records the drag start,
' MouseMove turns the pixel offset into a new value and repaints, and MouseUp reports the final
' value. Resize rebuilds the border path, the bar size and an empty brush array, and Paint fills
' that array lazily, so Resize must run before the first Paint. DoubleBufferedPanel is a Panel
' that paints itself with double buffering.
Imports Main.Util
Imports System.Drawing.Drawing2D
Public Class ControlVolume
    Private BorderPen As New Pen(Color.DarkGreen, 2)
    Private BorderPath As GraphicsPath
    ''' <summary>
    ''' Paint loops 0 To TotalDisplayBars, so 21 bars are drawn, each separated by BarDistance
    ''' pixels.
    ''' </summary>
    Private Const TotalDisplayBars As Integer = 20, BarDistance As Integer = 4
    Private BarRect As Rectangle
    Private Gradients() As LinearGradientBrush


    Private BarsToDisplay As Integer

    Private minValue As Double = -60
    Private maxValue As Double = 6
    ''' <summary>
    ''' Value units moved per pixel of vertical drag; Ctrl held at MouseDown selects MMControlFactor
    ''' for finer steps.
    ''' </summary>
    Private curValue As Double = 2

    Private MouseDownY, PrevMouseDownY As Integer
    Private MouseDownValue As Double

    Private MM_Initialized As Boolean
    Private MM_DifFactor As Double
    Public MMDefaultFactor As Double = 0.2
    Public MMControlFactor As Double = 0.1

#Region " Events "
    Public Event ValueChanging(ByVal Sender As Object, ByVal NewValue As Double)
    Public Event ValueChanged(ByVal Sender As Object, ByVal NewValue As Double)
#End Region

#Region " Properties "

    Public Property Maximum() As Double
        Get
            Return maxValue
        End Get
        Set(ByVal Value As Double)
            maxValue = Value
        End Set
    End Property

    Public Property Minimum() As Double
        Get
            Return minValue
        End Get
        Set(ByVal Value As Double)
            minValue = Value
        End Set
    End Property

    Public Property Value() As Double
        Get
            Return curValue
        End Get
        Set(ByVal Value As Double)
            curValue = Value
            Refresh()
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return BorderPen.Color
        End Get
        Set(ByVal Value As Color)
            BorderPen.Color = Value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Corners are cut at 3% of the width and 5% of the height, and each corner joins its two
    ''' points with AddCurve. The previous path is disposed only after the new one is built.
    ''' </summary>
    Private Sub CreateShapePath()
        Dim Path As New GraphicsPath

        Dim TopLeft As PointF = GetPoint(0.03, 0)
        Dim TopRight As PointF = GetPoint(0.97, 0)
        Dim RightTop As PointF = GetPoint(1, 0.05)
        Dim RightBottom As PointF = GetPoint(1, 0.95)
        Dim BottomRight As PointF = GetPoint(0.97, 1)
        Dim BottomLeft As PointF = GetPoint(0.03, 1)
        Dim LeftBottom As PointF = GetPoint(0, 0.95)
        Dim LeftTop As PointF = GetPoint(0, 0.05)

        Path.AddLine(TopLeft, TopRight)
        Path.AddCurve(New PointF() {TopRight, RightTop})


        Path.AddLine(RightTop, RightBottom)
        Path.AddCurve(New PointF() {RightBottom, BottomRight})

        Path.AddLine(BottomRight, BottomLeft)
        Path.AddCurve(New PointF() {BottomLeft, LeftBottom})

        Path.AddLine(LeftBottom, LeftTop)
        Path.AddCurve(New PointF() {LeftTop, TopLeft})

        If BorderPath IsNot Nothing Then BorderPath.Dispose()
        BorderPath = Path
    End Sub

    ''' <summary>
    ''' PointF is a structure passed ByVal, so only the returned copy is shifted and the caller's
    ''' point stays unchanged.
    ''' </summary>
    Private Function SubLeftFromPoint(ByVal wPoint As PointF) As PointF
        wPoint.X += 1
        Return wPoint
    End Function

    Private Function SubRightFromPoint(ByVal wPoint As PointF) As PointF
        wPoint.X -= 1
        Return wPoint
    End Function

    ''' <summary>
    ''' Fractions are scaled by size minus one so that 1 lands on the last pixel; with a width of
    ''' 101, Xpos 0.97 gives X = 97.
    ''' </summary>
    Private Function GetPoint(ByVal Xpos As Double, ByVal Ypos As Double) As PointF
        Return New PointF((Me.ClientRectangle.Width - 1) * Xpos, (Me.ClientRectangle.Height - 1) * Ypos)
    End Function

    Private Sub ControlVolume_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Cleared first so that a right or middle press cannot continue an earlier drag.
        MM_Initialized = False
        If e.Button = Windows.Forms.MouseButtons.Left Then
            MouseDownY = e.Y : PrevMouseDownY = e.Y
            ' Each move is measured from this start value and start Y, not added step by step, so
            ' rounding does not build up.
            MouseDownValue = curValue
            MM_Initialized = True
            If IsCtrlKeyPressed() = True Then
                MM_DifFactor = MMControlFactor
            Else
                MM_DifFactor = MMDefaultFactor
            End If
        End If
    End Sub

    Private Sub ControlVolume_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If MM_Initialized And e.Button = Windows.Forms.MouseButtons.Left Then
            If e.Y <> PrevMouseDownY Then
                ' Screen Y grows downward, so dragging down lowers the value; with factor 0.2, a
                ' move 10 px down gives DifValue 2, and 2 becomes 0.
                Dim DifValue As Double = (e.Y - MouseDownY) * MM_DifFactor
                curValue = FixBound(MouseDownValue - DifValue, minValue, maxValue)
                RaiseEvent ValueChanging(Me, curValue)
                PrevMouseDownY = e.Y
                Refresh()
            End If
        End If
    End Sub

    Private Sub ControlVolume_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' ValueChanged fires only for drags that began with the left button.
        If MM_Initialized Then
            RaiseEvent ValueChanged(Me, curValue)
        End If
        MM_Initialized = False
    End Sub

    Private Sub ControlVolume_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        With e.Graphics

            ' Bars are stacked from the top down, and the unlit ones are those with the lowest
            ' indexes, so the column fills from the bottom up.
            Dim rect As Rectangle = BarRect
            rect.Y = BarDistance
            Dim UnlitBarCount As Integer = Me.UnlitBarCount
            Dim i As Integer
            For i = 0 To TotalDisplayBars
                ' The brush is created at this bar's own rectangle so that its gradient lines up
                ' with the bar; Resize clears the array so brushes are rebuilt at the new size.
                If Gradients(i) Is Nothing Then
                    ' Indexes 0 and 1, the two top bars, use red tones.
                    If i > 1 Then
                        Gradients(i) = New LinearGradientBrush(rect, Color.LightGreen, Color.DarkGreen, LinearGradientMode.ForwardDiagonal)
                    Else
                        Gradients(i) = New LinearGradientBrush(rect, Color.Pink, Color.DarkRed, LinearGradientMode.ForwardDiagonal)
                    End If
                End If
                If i >= UnlitBarCount Then
                    .FillRectangle(Gradients(i), rect)
                    .DrawRectangle(Pens.Green, rect)
                Else
                    .DrawRectangle(Pens.LightGreen, rect)
                End If
                rect.Offset(0, rect.Height + BarDistance)
            Next

            ' Set after the bars, so only the border is anti-aliased.
            .SmoothingMode = SmoothingMode.AntiAlias
            .DrawPath(BorderPen, BorderPath)
        End With
    End Sub

    ''' <summary>
    ''' With min -60, max 6 and value 2: the range is 66, the offset is 62, and Percent is about
    ''' 0.939. Then 21 − 19.73 rounds to 1, so only the top bar is unlit. At the minimum all 21 bars
    ''' are unlit, and at the maximum none are.
    ''' </summary>
    Private Function UnlitBarCount() As Integer
        Dim TotalRange As Integer = CInt(maxValue - minValue)
        Dim Value As Integer = CInt(FixBound(curValue, minValue, maxValue) - minValue)
        Dim Percent As Double = Value / TotalRange
        BarsToDisplay = CInt(TotalDisplayBars + 1 - (TotalDisplayBars + 1) * Percent)
        Return BarsToDisplay
    End Function

    Private Sub ControlVolume_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        CreateShapePath()
        BarRect.X = BarDistance
        BarRect.Width = Me.Width - 9

        ' The result of "/" is a Double that is rounded into an Integer; for a client height of
        ' 288 it gives (288 − 88) / 20 = 10 px per bar.
        Dim BarHeight As Integer = ((Me.ClientRectangle.Height - 80 - 8) / 20)
        BarRect.Height = BarHeight
        If Gradients IsNot Nothing Then
            For Each Brush As LinearGradientBrush In Gradients
                If Brush IsNot Nothing Then Brush.Dispose()
            Next
        End If
        ' Leaves 21 empty slots, indexes 0 to 20, which Paint fills on demand.
        ReDim Gradients(TotalDisplayBars)

    End Sub
End Class

Public Class DoubleBufferedPanel
    Inherits Panel

    ''' <summary>
    ''' Double buffering with AllPaintingInWmPaint and UserPaint removes flicker, and ResizeRedraw
    ''' repaints the whole panel on every resize.
    ''' </summary>
    Public Sub New()
        DoubleBuffered = True
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
        UpdateStyles()
    End Sub
End Class
