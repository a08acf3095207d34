''' <summary>
''' Two-channel level meter. Levels are in dB and map to bar height by the same law as the volume
''' bar, height = 10 ^ ((dB - 6) / 40) of the meter, so +6 dB fills it and 0 dB reaches about 71%.
''' The part above -6 dB is yellow and above 0 dB red.
''' </summary>
Public Class GFVUMeter
    Inherits GFControlClass

    Public Const MaxValue As Double = 6.0
    Public BackColor As Color
    Public ReadOnly DefaultBackColor As Color = Color.FromArgb(40, 40, 40)

    Public Event RightClicked()

    Private LeftValue As Double = -100
    Private RightValue As Double = -100

    Public Sub New()
        MyBase.New()
        Name = "VUMeter"
        BackColor = DefaultBackColor
    End Sub

    Public Sub SetValue(ByVal Left As Double, ByVal Right As Double)
        If Left = LeftValue AndAlso Right = RightValue Then Exit Sub
        LeftValue = Left
        RightValue = Right
        Redraw()
    End Sub

    ''' <summary>
    ''' Lit height in pixels of a level for a bar of the given height.
    ''' </summary>
    Private Shared Function GetBarHeight(ByVal dB As Double, ByVal Height As Integer) As Integer
        Return CInt(UtilFunctions.FixBound(Math.Pow(10, (dB - MaxValue) / 40), 0.0, 1.0) * Height)
    End Function

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
        If Button.KeyCode = Keys.RButton Then RaiseEvent RightClicked()
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        Using BackBrush As New SolidBrush(BackColor)
            e.Graphics.FillRectangle(BackBrush, Rect)
        End Using
        ' Two bars side by side with a 3 px margin round and between them.
        Dim BarWidth As Integer = (Rect.Width - 9) \ 2
        Dim BarHeight As Integer = Rect.Height - 6
        DrawBar(e.Graphics, New Rectangle(Rect.X + 3, Rect.Y + 3, BarWidth, BarHeight), LeftValue)
        DrawBar(e.Graphics, New Rectangle(Rect.X + 6 + BarWidth, Rect.Y + 3, BarWidth, BarHeight), RightValue)
        e.Graphics.DrawRectangle(Pens.DimGray, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
        Return False
    End Function

    Private Sub DrawBar(ByVal g As Graphics, ByVal Bar As Rectangle, ByVal dB As Double)
        If Bar.Width <= 0 OrElse Bar.Height <= 0 Then Exit Sub
        Dim Lit As Integer = GetBarHeight(dB, Bar.Height)
        Dim YellowAt As Integer = GetBarHeight(-6, Bar.Height)
        Dim RedAt As Integer = GetBarHeight(0, Bar.Height)
        ' Each zone is filled from the bottom up to the smaller of its own top and the level.
        g.FillRectangle(Brushes.LimeGreen, Bar.X, Bar.Bottom - Math.Min(Lit, YellowAt), Bar.Width, Math.Min(Lit, YellowAt))
        If Lit > YellowAt Then g.FillRectangle(Brushes.Yellow, Bar.X, Bar.Bottom - Math.Min(Lit, RedAt), Bar.Width, Math.Min(Lit, RedAt) - YellowAt)
        If Lit > RedAt Then g.FillRectangle(Brushes.Red, Bar.X, Bar.Bottom - Lit, Bar.Width, Lit - RedAt)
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
