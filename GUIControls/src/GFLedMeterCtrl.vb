''' <summary>
''' Row of TotalLeds LEDs across the width. The share of lit LEDs is the share of CurValue between
''' MinValue and MaxValue, rounded; they light from the left, or from the right when LeftToRight is
''' False.
''' </summary>
Public Class GFLedMeterCtrl
    Inherits GFControlClass

    ''' <summary>
    ''' A count of zero or less makes Handler_Paint return before drawing anything, so the control
    ''' then shows nothing at all.
    ''' </summary>
    Public TotalLeds As Integer = 10
    Public MinValue As Double = 0.0
    Public MaxValue As Double = 1.0
    Public CurValue As Double = 0.0
    Public LightedLedPen As Pen = Pens.DarkRed
    Public LightedLedBrush As SolidBrush = CType(Brushes.Red, SolidBrush)
    Public LeftToRight As Boolean = True

    Public Sub New()
        MyBase.New()
        Name = "LedMeter"
    End Sub

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        If TotalLeds <= 0 Then Return False
        Dim Lit As Integer = 0
        ' Lit stays 0 when MinValue equals MaxValue, which avoids dividing by zero. For example,
        ' Min 0, Max 1, Cur 0.46 and 10 LEDs give 4.6, which rounds to 5 lit. FixBound clamps the
        ' count to 0..TotalLeds, so a value outside the range lights all LEDs or none.
        If MaxValue <> MinValue Then Lit = CInt(UtilFunctions.FixBound(Math.Round((CurValue - MinValue) / (MaxValue - MinValue) * TotalLeds), 0.0, TotalLeds))
        ' Integer division leaves any spare pixels unused at the right: a width of 105 with 10
        ' LEDs gives 10 px each and 5 px spare.
        Dim LedWidth As Integer = Rect.Width \ TotalLeds
        For i As Integer = 0 To TotalLeds - 1
            ' The 1 px inset and the width of LedWidth - 3 leave a dark gap between neighbouring
            ' LEDs, because DrawRectangle covers one pixel more than the given width.
            Dim Led As New Rectangle(Rect.X + i * LedWidth + 1, Rect.Y + 1, LedWidth - 3, Rect.Height - 3)
            Dim IsLit As Boolean
            ' From the right, 3 lit of 10 lights i = 7, 8 and 9.
            If LeftToRight Then IsLit = i < Lit Else IsLit = i >= TotalLeds - Lit
            If IsLit Then
                e.Graphics.FillRectangle(LightedLedBrush, Led)
                e.Graphics.DrawRectangle(LightedLedPen, Led)
            Else
                e.Graphics.FillRectangle(Brushes.Gainsboro, Led)
                e.Graphics.DrawRectangle(Pens.Gray, Led)
            End If
        Next
        Return False
    End Function

    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        If Not KeepPosition Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If
        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)
    End Sub
End Class
