''' <summary>
''' Horizontal slider for a whole-number setting (MIDI volume, velocity, transpose). The bar fills
''' from the left in proportion to Value between MinValue and MaxValue; a left drag across the full
''' width moves the value over the full range.
''' </summary>
Public Class GFHTrackBar
    Inherits GFControlClass

    Public MinValue As Integer = 0
    ''' <summary>
    ''' 0..127 is the default range. Set MinValue and MaxValue before Value, because the setter
    ''' clamps against whatever bounds apply at that moment.
    ''' </summary>
    Public MaxValue As Integer = 127
    Public Title As String = ""
    Public BackBrush As Brush = New SolidBrush(Color.FromArgb(70, 70, 80))
    Public BarBrush As Brush = Brushes.SteelBlue
    Public TextColorBrush As Brush = Brushes.White
    Public Font As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)

    Public Event ValueChanged(ByVal NewValue As Integer)

    Private wValue As Integer
    Private MM_Dragging As Boolean
    Private MM_StartX As Integer
    Private MM_StartValue As Integer

    Public Sub New()
        MyBase.New()
        Name = "TrackBar"
    End Sub

    Public Property Value() As Integer
        Get
            Return wValue
        End Get
        Set(ByVal value As Integer)
            ' Setting Value only clamps it. It raises no ValueChanged and does not redraw; only a
            ' drag in MouseMove does both.
            wValue = UtilFunctions.FixBound(value, MinValue, MaxValue)
        End Set
    End Property

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub
        MM_Dragging = True
        ' The drag is relative. The start X and value are kept so each move adds the pointer's
        ' offset to the starting value instead of jumping to the pointer.
        MM_StartX = e.X
        MM_StartValue = wValue
        HandlingMouseDown = True
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not MM_Dragging OrElse Rect.Width <= 0 Then Exit Sub
        ' Example: width 100, range 0..127, start 64, pointer 20 px right: 64 + 20 * 127 / 100 =
        ' 89.4, rounded to 89. The width check above rules out a division by zero.
        Dim NewValue As Integer = UtilFunctions.FixBound(CInt(Math.Round(MM_StartValue + (e.X - MM_StartX) * (MaxValue - MinValue) / Rect.Width)), MinValue, MaxValue)
        ' Moves too small to change the rounded value raise no event and no redraw.
        If NewValue = wValue Then Exit Sub
        wValue = NewValue
        RaiseEvent ValueChanged(wValue)
        Redraw()
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Any button's release ends the drag, not only the left one.
        MM_Dragging = False
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        With e.Graphics
            .FillRectangle(BackBrush, Rect)
            If MaxValue > MinValue Then
                ' The fill width is proportional to the value. Example: 64 in 0..127 on width 100
                ' gives 64 / 127 * 100 = 50.4, so 50 pixels. The MaxValue > MinValue guard avoids
                ' dividing by zero.
                .FillRectangle(BarBrush, Rect.X, Rect.Y + 2, CInt((wValue - MinValue) / (MaxValue - MinValue) * Rect.Width), Rect.Height - 4)
            End If
            Dim txt As String = CStr(wValue)
            If Title <> "" Then txt = Title & " " & txt
            Using sf As StringFormat = GFLabel.GetStringFormat(ContentAlignment.MiddleCenter)
                .DrawString(txt, Font, TextColorBrush, New RectangleF(Rect.X, Rect.Y, Rect.Width, Rect.Height), sf)
            End Using
            .DrawRectangle(Pens.Black, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
        End With
        Return False
    End Function

    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        ' Sizes are multiplied from their current values, so each call scales again. The font
        ' stays in pixel units, so its size is scaled here.
        Font = New Font(Font.FontFamily.Name, DPI.ScaleY(CInt(Font.Size)), Font.Style, GraphicsUnit.Pixel)
        If Not KeepPosition Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If
        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)
    End Sub
End Class
