''' <summary>
''' Horizontal volume bar in dB. The bar length follows the same law as the volume automation
''' lane: length = 10 ^ ((dB - 6) / 40) of the full width, so +6 dB fills it, 0 dB fills about 71%
''' and -6 dB half. A left drag changes the length relative to where it started.
''' </summary>
Public Class GFHVolumeBar
    Inherits GFControlClass

    ''' <summary>
    ''' 6 dB is both the top of the range and the value that fills the whole bar.
    ''' </summary>
    Public Const MaxValue As Double = 6.0
    ''' <summary>
    ''' Silence; any length below this value's length shows as MinValue.
    ''' </summary>
    Public Const MinValue As Double = -100.0

    Public BackBrush As SolidBrush
    Public Font As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
    Public TextColorBrush As Brush = Brushes.White

    Public Event ValueChanged(ByVal NewValue As Double)

    ''' <summary>
    ''' A new bar starts at 0.0, the Double default, which shows as 0.0 dB rather than MinValue.
    ''' </summary>
    Private wValue As Double
    Private BarColor1 As Color
    Private BarColor2 As Color
    Private MM_Dragging As Boolean
    Private MM_StartX As Integer
    Private MM_StartPos As Double

    Public Sub New()
        MyBase.New()
        Name = "VolumeBar"
        ' The constructor sets BackBrush and both gradient colours through SetDefaultColors;
        ' calling it again later restores all three.
        SetDefaultColors()
    End Sub

    Public Property Value() As Double
        Get
            Return wValue
        End Get
        Set(ByVal value As Double)
            wValue = UtilFunctions.FixBound(value, MinValue, MaxValue)
        End Set
    End Property

    Public Sub SetDefaultColors()
        BackBrush = New SolidBrush(Color.FromArgb(70, 70, 80))
        SetBarGradientColors(Color.LimeGreen, Color.DarkGreen)
    End Sub

    Public Sub SetBarGradientColors(ByVal Color1 As Color, ByVal Color2 As Color)
        BarColor1 = Color1
        BarColor2 = Color2
    End Sub

    ''' <summary>
    ''' Bar length (0..1) of a value in dB.
    ''' </summary>
    Private Shared Function GetPosFromValue(ByVal dB As Double) As Double
        If dB <= MinValue Then Return 0
        ' Examples: 0 dB gives 10 ^ (-0.15) = 0.708, -34 dB gives 0.1, +6 dB gives 1.
        Return Math.Pow(10, (dB - MaxValue) / 40)
    End Function

    ''' <summary>
    ''' Value in dB of a bar length, rounded to 0.1 dB. Lengths below MinValue's give MinValue.
    ''' </summary>
    Private Shared Function GetValueFromPos(ByVal Pos As Double) As Double
        ' The threshold is the length of -99.9 dB, about 0.0022. Lengths at or below it, including
        ' 0, return MinValue before Log10 could be given zero.
        If Pos <= GetPosFromValue(MinValue + 0.1) Then Return MinValue
        ' This is the inverse of GetPosFromValue. Example: length 0.5 gives log10(0.5) * 40 + 6 =
        ' -6.04, rounded to -6.0.
        Return UtilFunctions.FixBound(Math.Round(Math.Log10(Pos) * 40 + MaxValue, 1), MinValue, MaxValue)
    End Function

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub
        MM_Dragging = True
        MM_StartX = e.X
        ' The drag works on bar length, not dB, so the same pixel distance changes the value more
        ' near the bottom than near the top.
        MM_StartPos = GetPosFromValue(wValue)
        HandlingMouseDown = True
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not MM_Dragging OrElse Rect.Width <= 0 Then Exit Sub
        ' Example: width 100, start 0 dB (length 0.708), pointer 21 px left: 0.708 - 0.21 = 0.498,
        ' and GetValueFromPos turns that into -6.1 dB.
        Dim Pos As Double = UtilFunctions.FixBound(MM_StartPos + (e.X - MM_StartX) / Rect.Width, 0.0, 1.0)
        Dim NewValue As Double = GetValueFromPos(Pos)
        ' A move that rounds to the same 0.1 dB step raises no event.
        If NewValue = wValue Then Exit Sub
        wValue = NewValue
        RaiseEvent ValueChanged(wValue)
        Redraw()
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MM_Dragging = False
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        With e.Graphics
            .FillRectangle(BackBrush, Rect)
            ' At MinValue the length is 0, so no bar is drawn. Example: 0 dB on width 96 gives
            ' 0.708 * 96 = 68 pixels.
            Dim BarWidth As Integer = CInt(GetPosFromValue(wValue) * Rect.Width)
            If BarWidth > 0 Then
                ' The gradient brush is built from the current Rect on each paint and disposed
                ' afterwards, so it always matches the control's size.
                Using BarBrush As New Drawing2D.LinearGradientBrush(Rect, BarColor1, BarColor2, Drawing2D.LinearGradientMode.Vertical)
                    .FillRectangle(BarBrush, Rect.X, Rect.Y, BarWidth, Rect.Height)
                End Using
            End If
            ' One decimal place, e.g. -6.1 dB. The next line swaps in "-inf dB" for MinValue.
            Dim txt As String = Format(wValue, "#0.0 dB")
            If wValue <= MinValue Then txt = "-inf dB"
            Using sf As StringFormat = GFLabel.GetStringFormat(ContentAlignment.MiddleCenter)
                .DrawString(txt, Font, TextColorBrush, New RectangleF(Rect.X, Rect.Y, Rect.Width, Rect.Height), sf)
            End Using
            .DrawRectangle(Pens.Black, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
        End With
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
    End Sub
End Class
