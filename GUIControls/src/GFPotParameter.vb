''' <summary>
''' Effect parameter knob: the title above, a knob of the given size, and the value with its units
''' below. CurValue runs from MinValue to MaxValue; a left drag of 100 px upwards covers the whole
''' range. The value is shown multiplied by ValueDisplayMultiplier and formatted by FormatString.
''' </summary>
Public Class GFPotParameter
    Inherits GFControlClass

    Public MinValue As Double = 0.0
    Public MaxValue As Double = 1.0
    Public CurValue As Double = 0.0
    Public FormatString As String = "#0.00"
    Public ValueDisplayMultiplier As Double = 1.0
    Public Title As String
    Public Units As String
    Public Font As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)

    ''' <summary>
    ''' The new value is passed as a Single, so subscribers get it at reduced precision.
    ''' </summary>
    Public Event ValueChanged(ByVal Sender As Object, ByVal NewValue As Single)
    Public Event RClick(ByVal Sender As Object)

    ''' <summary>
    ''' KnobWidth and KnobHeight are in the same pixel units as Rect and are scaled together with it
    ''' in ScaleByDPI.
    ''' </summary>
    Private KnobWidth As Integer
    Private KnobHeight As Integer
    Private MM_Dragging As Boolean
    Private MM_StartY As Integer
    Private MM_StartValue As Double

    Public Sub New(ByVal Title As String, ByVal Units As String, ByVal KnobWidth As Integer, ByVal KnobHeight As Integer)
        MyBase.New()
        Name = "PotParameter"
        Me.Title = Title
        Me.Units = Units
        Me.KnobWidth = KnobWidth
        Me.KnobHeight = KnobHeight
    End Sub

    ''' <summary>
    ''' TextHeight is the height of both the title row and the value row: the font height plus 2 px.
    ''' </summary>
    Private ReadOnly Property TextHeight() As Integer
        Get
            Return CInt(Font.Height) + 2
        End Get
    End Property

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
        ' Only a right click raises RClick; the left button is used for dragging instead.
        If Button.KeyCode = Keys.RButton Then RaiseEvent RClick(Me)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub
        MM_Dragging = True
        MM_StartY = e.Y
        ' The start point and value are stored so that each move is measured from where the drag
        ' began, not added up step by step.
        MM_StartValue = CurValue
        HandlingMouseDown = True
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not MM_Dragging Then Exit Sub
        ' For example, Min 0, Max 10, starting at 4 and dragged 25 px up gives 4 + 25 * 10 / 100 =
        ' 6.5. Clamping between Math.Min and Math.Max also handles Max below Min, in which case an
        ' upward drag lowers the value. Unlike GFPotCtrl, the value is not rounded.
        Dim NewValue As Double = UtilFunctions.FixBound(MM_StartValue + (MM_StartY - e.Y) * (MaxValue - MinValue) / GFPotCtrl.DragRange, Math.Min(MinValue, MaxValue), Math.Max(MinValue, MaxValue))
        ' Once the value is clamped at an end, further movement raises no event and causes no
        ' redraw.
        If NewValue = CurValue Then Exit Sub
        CurValue = NewValue
        RaiseEvent ValueChanged(Me, CSng(CurValue))
        Redraw()
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MM_Dragging = False
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        Dim Pos As Double = 0
        ' Pos is the fraction of the range shown by the knob. It is 0 when MinValue equals
        ' MaxValue and is clamped to 0..1 when CurValue lies outside the range.
        If MaxValue <> MinValue Then Pos = UtilFunctions.FixBound((CurValue - MinValue) / (MaxValue - MinValue), 0.0, 1.0)
        ' The knob is centred horizontally and sits just below the title row.
        Dim Knob As New Rectangle(Rect.X + (Rect.Width - KnobWidth) \ 2, Rect.Y + TextHeight, KnobWidth, KnobHeight)
        GFPotCtrl.DrawKnob(e.Graphics, Knob, Pos, Color.SteelBlue)

        ' For example, CurValue 0.25 with a multiplier of 100 and format "#0.00" shows "25.00".
        ' The multiplier changes only the display, never CurValue.
        Dim txt As String = Format(CurValue * ValueDisplayMultiplier, FormatString)
        If Units <> "" Then txt &= " " & Units
        Using sf As StringFormat = GFLabel.GetStringFormat(ContentAlignment.TopCenter)
            e.Graphics.DrawString(Title, Font, Brushes.Black, New RectangleF(Rect.X, Rect.Y, Rect.Width, TextHeight), sf)
            ' The value row starts 2 px below the knob.
            e.Graphics.DrawString(txt, Font, Brushes.Black, New RectangleF(Rect.X, Knob.Bottom + 2, Rect.Width, TextHeight), sf)
        End Using
        Return False
    End Function

    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        Font = New Font(Font.FontFamily.Name, DPI.ScaleY(CInt(Font.Size)), Font.Style, GraphicsUnit.Pixel)
        If Not KeepPosition Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If
        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)
        KnobWidth = DPI.ScaleX(KnobWidth)
        KnobHeight = DPI.ScaleY(KnobHeight)
    End Sub
End Class
