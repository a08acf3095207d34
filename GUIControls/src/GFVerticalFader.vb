''' <summary>
''' Pop-up vertical fader, used by the strip for trim. MaxValue is at the top of the travel. A left
''' drag moves the value relative to where it started; releasing the button raises
''' SelectionFinished so the owner can close the fader.
''' </summary>
Public Class GFVerticalFader
    Inherits GFControlClass

    ''' <summary>
    ''' MinValue and MaxValue are plain fields. Changing them, as SetTrimMode does, does not
    ''' re-clamp a value that is already stored, so the caller should assign Value again after
    ''' changing the range.
    ''' </summary>
    Public MinValue As Double = -12.0
    Public MaxValue As Double = 12.0
    Public Title As String = ""
    Public Font As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)

    Public Event ValueChanged(ByVal NewValue As Double)
    Public Event SelectionFinished()

    Private Const TopMargin As Integer = 18
    Private Const BottomMargin As Integer = 6
    Private Const KnobHeight As Integer = 10

    Private wValue As Double
    ''' <summary>
    ''' Drag state. MouseDown sets it, MouseMove reads it and MouseUp clears it. MM_StartY and
    ''' MM_StartValue hold the pointer's Y and the value at the moment the button went down.
    ''' </summary>
    Private MM_Dragging As Boolean
    Private MM_StartY As Integer
    Private MM_StartValue As Double

    Public Sub New()
        MyBase.New()
        Name = "VerticalFader"
    End Sub

    Public Property Value() As Double
        Get
            Return wValue
        End Get
        Set(ByVal value As Double)
            ' Clamped against the range as it is at the time of assignment, so any range change
            ' must come before this assignment.
            wValue = UtilFunctions.FixBound(value, MinValue, MaxValue)
        End Set
    End Property

    ''' <summary>
    ''' Trim runs from -20 to +20 dB, the range of the trim automation lane.
    ''' </summary>
    Public Sub SetTrimMode()
        MinValue = -20.0
        MaxValue = 20.0
        Title = "Trim"
    End Sub

    Private ReadOnly Property Travel() As Integer
        Get
            ' The pixel distance the knob centre can travel. Example: a height of 160 gives 160 -
            ' 18 - 6 - 10 = 126. The floor of 1 keeps the divisor in Handler_MouseMove non-zero,
            ' so the track always has some length.
            Return Math.Max(1, Rect.Height - TopMargin - BottomMargin - KnobHeight)
        End Get
    End Property

    ''' <summary>
    ''' Knob centre, relative to Rect, for the current value.
    ''' </summary>
    Public ReadOnly Property FaderCenterX() As Integer
        Get
            Return Rect.Width \ 2
        End Get
    End Property
    Public ReadOnly Property FaderCenterY() As Integer
        Get
            ' A zero-width range would divide zero by zero, so the knob is pinned to the top
            ' instead.
            If MaxValue = MinValue Then Return TopMargin + KnobHeight \ 2
            ' MaxValue maps to TopMargin + 5 and MinValue to TopMargin + 5 + Travel. Example: over
            ' -20..20 with Travel 126, a value of 0 gives 18 + 5 + CInt(20 / 40 * 126) = 86.
            Return TopMargin + KnobHeight \ 2 + CInt((MaxValue - wValue) / (MaxValue - MinValue) * Travel)
        End Get
    End Property

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Other buttons leave the drag state untouched, so their MouseUp is ignored as well.
        If e.Button <> MouseButtons.Left Then Exit Sub
        MM_Dragging = True
        MM_StartY = e.Y
        ' The move is measured from this value rather than from the knob, so pressing anywhere
        ' starts a drag without jumping the value.
        MM_StartValue = wValue
        HandlingMouseDown = True
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not MM_Dragging Then Exit Sub
        ' Moving up raises the value. Example: travel 126 over -20..20, 63 px up from 0 gives 20.
        Dim NewValue As Double = Math.Round(UtilFunctions.FixBound(MM_StartValue + (MM_StartY - e.Y) * (MaxValue - MinValue) / Travel, MinValue, MaxValue), 1)
        ' The value is rounded to 0.1, so pointer moves that do not change it raise no
        ' ValueChanged and cause no redraw.
        If NewValue = wValue Then Exit Sub
        wValue = NewValue
        RaiseEvent ValueChanged(wValue)
        Redraw()
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A release without a preceding left-button press raises nothing.
        If Not MM_Dragging Then Exit Sub
        MM_Dragging = False
        HandlingMouseDown = False
        ' This is raised on every release after a drag, even when the value never changed.
        RaiseEvent SelectionFinished()
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        With e.Graphics
            .FillRectangle(Brushes.WhiteSmoke, Rect)
            .DrawRectangle(Pens.DimGray, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
            Using sf As StringFormat = GFLabel.GetStringFormat(ContentAlignment.MiddleCenter)
                ' The value is shown to one decimal in the strip above the track.
                .DrawString(Format(wValue, "#0.0"), Font, Brushes.Black, New RectangleF(Rect.X, Rect.Y, Rect.Width, TopMargin), sf)
            End Using
            Dim LineX As Integer = Rect.X + FaderCenterX
            ' The track spans exactly the range of the knob centre, from FaderCenterY at MaxValue
            ' down to FaderCenterY at MinValue.
            .FillRectangle(Brushes.DarkGray, LineX - 2, Rect.Y + TopMargin + KnobHeight \ 2, 4, Travel)
            ' 0 mark, when the range holds it.
            If MinValue < 0 AndAlso MaxValue > 0 Then
                ' The same mapping as FaderCenterY, with the value set to 0. Example: -12..12 with
                ' Travel 126 gives 23 + 63 px below Rect.Y.
                Dim ZeroY As Integer = Rect.Y + TopMargin + KnobHeight \ 2 + CInt(MaxValue / (MaxValue - MinValue) * Travel)
                .DrawLine(Pens.Black, Rect.X + 4, ZeroY, Rect.X + 10, ZeroY)
            End If
            ' The knob is centred on FaderCenterY, with a 4 px inset on each side.
            Dim Knob As New Rectangle(Rect.X + 4, Rect.Y + FaderCenterY - KnobHeight \ 2, Rect.Width - 8, KnobHeight)
            Using KnobBrush As New Drawing2D.LinearGradientBrush(Knob, Color.SlateGray, Color.White, Drawing2D.LinearGradientMode.ForwardDiagonal)
                .FillRectangle(KnobBrush, Knob)
            End Using
            .DrawRectangle(Pens.Gray, Knob)
        End With
        Return False
    End Function

    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        ' The font size is truncated to whole pixels before scaling. KeepPosition spares only X
        ' and Y; the size is always scaled.
        Font = New Font(Font.FontFamily.Name, DPI.ScaleY(CInt(Font.Size)), Font.Style, GraphicsUnit.Pixel)
        If Not KeepPosition Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If
        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)
    End Sub
End Class
