''' <summary>
''' Draws a vertical fader whose handle the user drags with the left mouse button, with Ctrl
''' switching to the fine-tune factor, a quarter by default. A right click resets the value to
''' RClickValue. GetYfromValue and GetValueFromY map values linearly onto the track, with MinValue
''' at the top handle centre and MaxValue at the bottom, so the defaults put 12 at the top and -12
''' at the bottom. ScaleByDPI sets FaderAreaRect and FaderRectAddY, which both mappings and all
''' drawing read. While a drag is active, the CurValue setter ignores assignments and MouseMove
''' writes the value directly.
''' </summary>
Public Class GFCommonFader
    Inherits GFControlClass
    ' --------------------------------------------------
    ' Mouse Interaction
    ' --------------------------------------------------
#Region "Mouse Interaction"

    Public Event ValueChanged(ByVal Sender As Object, ByVal NewValue As Single)

    ''' <summary>
    ''' Only a right click acts. It goes through the CurValue setter, which ignores the reset during
    ''' a drag, and ValueChanged is raised before the redraw.
    ''' </summary>
    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
        If Button.KeyCode = Keys.RButton Then
            CurValue = RClickValue
            RaiseEvent ValueChanged(Me, CurValue)
            Redraw()
        End If
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim FaderPos As New Rectangle

        ' Passing Nothing makes DrawFader compute the handle rectangle without drawing. The
        ' rectangle is relative to Rect because painting translates to Rect's origin, so it is
        ' moved by Rect.X and Rect.Y before being compared with mouse coordinates.
        FaderPos = DrawFader(Nothing)
        FaderPos.Offset(Rect.X, Rect.Y)

        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        ' Only a left press on the handle itself starts a drag; clicks elsewhere on the track do
        ' not move the handle.
        If Not FaderPos.Contains(e.X, e.Y) Then Exit Sub
        ' Init mouse move code
        InitMMData(e)
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim DifValue As Double
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        If Not MM_Initialized Then Exit Sub
        If MM_PrevMouseY = e.Y Then Exit Sub     ' no change
        ' Calculate difference in mouse movement
        DifValue = (e.Y - MM_StartMouseY) * MM_DifFactor
        ' The target Y is the handle's start Y plus the mouse travel times MM_DifFactor; for
        ' example, 40 pixels down with Ctrl gives 10 pixels of handle travel. wCurValue is written
        ' directly because the CurValue setter refuses changes while MM_Initialized is set.
        wCurValue = GetValueFromY(MM_StartFaderY + DifValue)
        RaiseEvent ValueChanged(Me, CurValue)
        Redraw()
        ' If ctrl key has since changed (pressed/released) then re-init the mouse move code
        If UtilFunctions.IsCtrlKeyPressed() <> MM_PrevCtrlKey Then
            ' Re-initialising starts the new factor from the current mouse and handle positions,
            ' so toggling Ctrl mid-drag does not rescale the travel already made.
            InitMMData(e)
        End If
        MM_PrevMouseY = e.Y
    End Sub
    ''' <summary>
    ''' Works as the inverse of GetYfromValue: Y is passed to UtilFunctions.FixBound with the top
    ''' and bottom handle-centre positions as bounds, then scaled back to a value. Example with
    ''' FaderAreaRect.Height 112, FaderHeight 16, FaderRectAddY 16 and the default range: the bounds
    ''' are 24 and 120 and the scale is (112-16)/(-12-12) = -4, so Y 24 gives 12, Y 72 gives 0 and Y
    ''' 120 gives -12.
    ''' </summary>
    Private Function GetValueFromY(ByVal wY As Double) As Double
        ' the fader rectangle is calculated based on fader's width. (From the top of the fader to the bottom of the fader)
        ' We have to take into consideration that it will be out of fader rect when out maximum and minimum values are applyed
        wY = UtilFunctions.FixBound(wY, FaderRectAddY + FaderHeight \ 2, FaderAreaRect.Height - FaderHeight \ 2 + FaderRectAddY)
        Return (wY - FaderHeight \ 2 - FaderRectAddY) / (((FaderAreaRect.Height - FaderHeight) / (MaxValue - MinValue))) + MinValue
    End Function

    ''' <summary>
    ''' Pixels of handle travel per pixel of mouse travel; InitMMData picks the fine-tune factor
    ''' while Ctrl is held.
    ''' </summary>
    Public Const_DefaultDifFactor As Double = 1.0
    Public Const_FineTuneDifFactor As Double = 1 / 4
    Private MM_StartValue As Double
    Private MM_StartFaderY As Integer
    Private MM_StartMouseY As Integer
    Private MM_PrevMouseY As Integer
    Private MM_DifFactor As Double
    Private MM_Initialized As Boolean
    Private MM_PrevCtrlKey As Boolean
    ''' <summary>
    ''' Records the drag's starting mouse Y, the handle Y for the current value and the Ctrl state,
    ''' and picks the travel factor from that state. MouseMove measures everything relative to these
    ''' values.
    ''' </summary>
    Private Sub InitMMData(ByVal e As System.Windows.Forms.MouseEventArgs)
        MM_StartValue = CurValue
        MM_StartMouseY = e.Y
        MM_StartFaderY = GetYfromValue(CurValue)
        MM_PrevCtrlKey = UtilFunctions.IsCtrlKeyPressed()
        MM_PrevMouseY = e.Y
        If MM_PrevCtrlKey Then
            MM_DifFactor = Const_FineTuneDifFactor
        Else
            MM_DifFactor = Const_DefaultDifFactor
        End If
        MM_Initialized = True
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Ends the drag, so CurValue assignments take effect again; the next drag needs a new
        ' MouseDown on the handle.
        MM_Initialized = False
    End Sub
#End Region
    ' --------------------------------------------------
    ' Display
    ' --------------------------------------------------
#Region "Display"
    ''' <summary>
    ''' The call order is the stacking order: the track and guide lines first, then the handle on
    ''' top, with the title and value text in their own bands. All drawing below uses coordinates
    ''' relative to Rect.
    ''' </summary>
    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        ' Translate the graphics component, so that the origin is at the beginning of the fader area
        e.Graphics.TranslateTransform(Rect.X, Rect.Y)
        DrawTitle(e)
        DrawFaderLine(e)
        DrawGuideLines(e)
        DrawFader(e)
        DrawText(e)
        e.Graphics.ResetTransform()
    End Function
    Private Sub DrawText(ByVal e As System.Windows.Forms.PaintEventArgs)
        If ShowValue = False Then Exit Sub
        With e.Graphics
            Dim sz As SizeF
            Dim txt As String
            ' With the default "#0.0", the value shows one decimal and at least one integer digit,
            ' for example "0.0" or "-2.5".
            txt = Format(CurValue, FormatString)
            sz = .MeasureString(txt, wFont)
            ' Places the value in the TextAreaHeight band just below the track area, centred
            ' horizontally on FaderLineX.
            Dim tY As Integer = FaderAreaRect.Height + TextAreaHeight / 2 - sz.Height / 2 + FaderRectAddY
            Dim tX As Integer = FaderLineX - sz.Width / 2
            .DrawString(txt, wFont, System.Drawing.Brushes.Black, tX, tY)
        End With
    End Sub
    Private Sub DrawTitle(ByVal e As System.Windows.Forms.PaintEventArgs)
        If ShowTitle = False Then Exit Sub
        With e.Graphics
            Dim sz As SizeF
            Dim txt As String
            txt = Title
            sz = .MeasureString(txt, wFont)

            ' The title sits at the top of the control, in the band that FaderRectAddY reserves
            ' above the track.
            Dim tY As Integer = 0
            Dim tX As Integer = FaderLineX - sz.Width / 2
            .DrawString(txt, wFont, TitleBrush, tX, tY)
        End With
    End Sub
    ''' <summary>
    ''' Besides scaling the font, Rect and fader sizes, this builds the track area: FaderAreaRect
    ''' starts as the scaled Rect, loses TextAreaHeight for each shown text band, and FaderRectAddY
    ''' moves the track below the title. Example: Rect.Height 144 with both bands and TextAreaHeight
    ''' 16 gives a track area 112 high starting at Y 16.
    ''' </summary>
    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        wFont = New Font(wFont.FontFamily.Name.ToString, DPI.ScaleY(wFont.Size), wFont.Style, GraphicsUnit.Pixel)
        If KeepPosition = False Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If
        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)

        FaderAreaRect = Rect
        FaderWidth = DPI.ScaleX(FaderWidth)
        FaderLineWidth = DPI.ScaleX(FaderLineWidth)
        FaderHeight = DPI.ScaleY(FaderHeight)

        If ShowValue Then FaderAreaRect.Height -= TextAreaHeight
        If ShowTitle Then
            FaderRectAddY = TextAreaHeight
            FaderAreaRect.Height -= TextAreaHeight
        End If
    End Sub
    ' ----------------------------------------
    ' Draw the fader line
    ' ----------------------------------------
    Private Sub DrawFaderLine(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The track runs from the handle centre at the top of the area to the handle centre at the
        ' bottom, so its length is the area height minus FaderHeight.
        Dim wRect As New Rectangle
        wRect.X = FaderLineX
        wRect.Y = FaderRectAddY + FaderHeight \ 2
        wRect.Height = FaderAreaRect.Height - FaderHeight
        wRect.Width = FaderLineWidth
        e.Graphics.FillRectangle(FaderLineBrush, wRect)
        e.Graphics.DrawRectangle(FaderLinePen, wRect)
    End Sub
    ' ----------------------------------------
    ' Draw guide lines (cents, semitones etc.)
    ' ----------------------------------------
    Private ReadOnly Property IsHighlightedLine(ByVal Index As Integer) As Boolean
        Get
            ' Negative indexes and indexes past the end of HGuideLines count as not highlighted,
            ' so extra guide lines are drawn plain.
            If Index < 0 Or Index > HGuideLines.GetUpperBound(0) Then Return False
            Return HGuideLines(Index)
        End Get
    End Property
    Private Sub DrawGuideLines(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim i As Integer = 0

        Dim wY As Integer
        With e.Graphics
            Dim wValue As Double
            ' With the defaults, the loop runs from 12 down to -12 in steps of -2, drawing 13
            ' lines with indexes 0 to 12; index 6 is the value 0. If GuideLineStep does not point
            ' from MinValue toward MaxValue, the loop draws nothing.
            For wValue = MinValue To MaxValue Step GuideLineStep
                wY = GetYfromValue(wValue)
                If IsHighlightedLine(i) Then
                    .DrawLine(HGuideLinePen, 0, wY, HGuideLineWidth, wY)
                Else
                    .DrawLine(GuideLinePen, 0, wY, GuideLineWidth, wY)
                End If
                i += 1
            Next
        End With
    End Sub

#End Region
    ' --------------------------------------------------
    ' Value Handling
    ' --------------------------------------------------
#Region "Value Handling"
    ''' <summary>
    ''' MinValue is the value at the top of the track and MaxValue the value at the bottom. They
    ''' need not be ascending, and the defaults put the larger number first.
    ''' </summary>
    Public MinValue As Double = 12.0
    Public MaxValue As Double = -12.0
    Public RClickValue As Double = 0.0
    Public Property CurValue() As Double
        Get
            Return wCurValue
        End Get
        Set(ByVal value As Double)
            ' While a drag is active, assignments are ignored, so the value set by the mouse wins.
            If MM_Initialized Then Exit Property
            wCurValue = value
        End Set
    End Property
    Private Function GetYfromValue(ByVal wValue As Double) As Integer
        ' With the example layout used for GetValueFromY, the factor is -4, so 12 maps to 24, 0 to
        ' 72 and -12 to 120; the result is bounded to that 24 to 120 range.
        Dim wFactor As Double = (FaderAreaRect.Height - FaderHeight) / (MaxValue - MinValue)
        Return UtilFunctions.FixBound(CInt((wValue - MinValue) * wFactor) + FaderHeight \ 2 + FaderRectAddY, FaderHeight \ 2 + FaderRectAddY, FaderAreaRect.Height - FaderHeight \ 2 + FaderRectAddY)
    End Function


#End Region
    ' --------------------------------------------------
    ' Fader Design Properties
    ' --------------------------------------------------
#Region "Fader"
    Public FaderLinePen As New Pen(Color.DarkGray)
    Public FaderLineBrush As New SolidBrush(Color.LightGray)
    Public FaderWidth As Integer = 16
    Public FaderHeight As Integer = 16
    Public FaderLineWidth As Integer = 4
    ''' <summary>
    ''' Left edge of the track; the handle, title and value are all positioned from it.
    ''' </summary>
    Public FaderLineX As Integer = 12
    ''' <summary>
    ''' The calculations read only its Height: the vertical space left for the track after the text
    ''' bands are removed.
    ''' </summary>
    Private FaderAreaRect As Rectangle
    Private FaderRectAddY As Integer = 0
    ''' <summary>
    ''' Returns the handle rectangle, centred horizontally on the track and vertically on the
    ''' current value's Y; with the defaults, X = 12 + 2 - 8 = 6. It draws only when e is given, and
    ''' the gradient brush is disposed after each paint.
    ''' </summary>
    Private Function DrawFader(ByVal e As System.Windows.Forms.PaintEventArgs) As Rectangle
        Dim wRect As New Rectangle
        wRect.X = FaderLineX + FaderLineWidth / 2 - FaderWidth / 2
        wRect.Width = FaderWidth
        wRect.Y = GetYfromValue(CurValue) - FaderHeight / 2
        wRect.Height = FaderHeight
        If e IsNot Nothing Then
            Using FaderBrush As New System.Drawing.Drawing2D.LinearGradientBrush(wRect, Color.SlateGray, Color.White, Drawing2D.LinearGradientMode.ForwardDiagonal)
                e.Graphics.FillRectangle(FaderBrush, wRect)
            End Using
            Dim mY As Integer = wRect.Y + wRect.Height \ 2
            e.Graphics.DrawLine(Pens.DarkSlateBlue, wRect.X + 2, mY, wRect.Right - 2, mY)
            e.Graphics.DrawRectangle(Pens.Gray, wRect)
        End If
        Return wRect
    End Function


#End Region
    ' --------------------------------------------------
    ' Design of Guide Lines
    ' --------------------------------------------------
#Region "GuideLines"
    Public GuideLineStep As Double = -2.0
    ''' <summary>
    ''' Holds one flag per guide line index, 0 to 40; a set flag draws that line with HGuideLinePen
    ''' and HGuideLineWidth.
    ''' </summary>
    Public HGuideLines(40) As Boolean
    Public GuideLineWidth As Integer = 4
    Public HGuideLineWidth As Integer = 6
    Public GuideLinePen As New Pen(Color.DimGray)
    Public HGuideLinePen As New Pen(Color.Black, 2)
#End Region

#Region "Title and Value Info"
    Public ShowTitle As Boolean = True
    Public Title As String = "Fader"
    Public TitleBrush As Brush = New SolidBrush(Color.Black)
    Public ShowValue As Boolean = True
    Public FormatString As String = "#0.0"
    ''' <summary>
    ''' Height of both the title band and the value band.
    ''' </summary>
    Public TextAreaHeight As Integer = 16

    Private wFont As New Font("MS Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)

#End Region

    Private wCurValue As Double = 0.0
    Public Sub New()
        MyBase.New()
        ' Index 6 is the guide line for value 0 with the default range and step.
        HGuideLines(6) = True
    End Sub
End Class
