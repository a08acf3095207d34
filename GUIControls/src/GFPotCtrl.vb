''' <summary>
''' Rotary knob without text. Value is a position from 0 (fully left, at 7 o'clock) to 1 (fully
''' right, at 5 o'clock). A left drag upwards turns it right: 100 px cover the whole range.
''' </summary>
Public Class GFPotCtrl
    Inherits GFControlClass

    Public Const DragRange As Integer = 100

    Public Grayed As Boolean
    Public Event ValueChanged(ByVal NewValue As Double)

    Private wValue As Double
    Private KnobColor As Color = Color.SteelBlue
    Private MM_Dragging As Boolean
    Private MM_StartY As Integer
    Private MM_StartValue As Double

    Public Sub New()
        MyBase.New()
        Name = "Pot"
    End Sub

    Public Property Value() As Double
        Get
            Return wValue
        End Get
        Set(ByVal value As Double)
            wValue = UtilFunctions.FixBound(value, 0.0, 1.0)
        End Set
    End Property

    ''' <summary>
    ''' Takes the knob colour from the title colour palette, so aux sends can be told apart.
    ''' </summary>
    Public Sub SetColorByIndex(ByVal Index As Integer)
        KnobColor = GFColor.GetColorObj(Index).Color2
    End Sub

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub
        MM_Dragging = True
        MM_StartY = e.Y
        MM_StartValue = wValue
        HandlingMouseDown = True
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not MM_Dragging Then Exit Sub
        Dim NewValue As Double = Math.Round(UtilFunctions.FixBound(MM_StartValue + (MM_StartY - e.Y) / DragRange, 0.0, 1.0), 3)
        If NewValue = wValue Then Exit Sub
        wValue = NewValue
        RaiseEvent ValueChanged(wValue)
        Redraw()
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MM_Dragging = False
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        Dim wColor As Color = KnobColor
        If Grayed Then wColor = Color.DimGray
        DrawKnob(e.Graphics, Rect, wValue, wColor)
        Return False
    End Function

    ''' <summary>
    ''' Draws a knob filling Area: a scale arc of 270 degrees, the part up to Pos in Color, and a
    ''' pointer at Pos.
    ''' </summary>
    Friend Shared Sub DrawKnob(ByVal g As Graphics, ByVal Area As Rectangle, ByVal Pos As Double, ByVal wColor As Color)
        Dim Size As Integer = Math.Min(Area.Width, Area.Height) - 2
        If Size <= 4 Then Exit Sub
        Dim Knob As New Rectangle(Area.X + (Area.Width - Size) \ 2, Area.Y + (Area.Height - Size) \ 2, Size, Size)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Using KnobBrush As New Drawing2D.LinearGradientBrush(Knob, Color.White, Color.Silver, Drawing2D.LinearGradientMode.ForwardDiagonal)
            g.FillEllipse(KnobBrush, Knob)
        End Using
        g.DrawEllipse(Pens.Gray, Knob)
        ' The scale starts at 135 degrees (7 o'clock) and runs clockwise for 270 degrees.
        Dim ArcRect As Rectangle = Knob
        ArcRect.Inflate(-2, -2)
        Using ArcPen As New Pen(wColor, 3)
            If Pos > 0 Then g.DrawArc(ArcPen, ArcRect, 135, CSng(270 * Pos))
        End Using
        Dim Angle As Double = (135 + 270 * Pos) * Math.PI / 180
        Dim cX As Single = Knob.X + Size / 2.0F
        Dim cY As Single = Knob.Y + Size / 2.0F
        Dim r As Single = Size / 2.0F - 4
        Using PointerPen As New Pen(Color.Black, 2)
            g.DrawLine(PointerPen, cX, cY, cX + CSng(Math.Cos(Angle) * r), cY + CSng(Math.Sin(Angle) * r))
        End Using
        g.SmoothingMode = Drawing2D.SmoothingMode.Default
    End Sub

    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        If Not KeepPosition Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If
        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)
    End Sub
End Class
