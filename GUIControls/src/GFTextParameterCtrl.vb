''' <summary>
''' Effect parameter shown as text: the title on the left and, from ParameterBox_X on, a box with
''' the value and its units. A left drag upwards on the control raises the value; 200 px cover the
''' whole range from MinValue to MaxValue.
''' </summary>
Public Class GFTextParameterCtrl
    Inherits GFControlClass

    ''' <summary>
    ''' This drag range is twice the knob's, so text parameters change half as fast per pixel.
    ''' </summary>
    Public Const DragRange As Integer = 200

    Public MinValue As Double = 0.0
    Public MaxValue As Double = 1.0
    Public CurValue As Double = 0.0
    Public FormatString As String = "#0.0"
    ''' <summary>
    ''' ParameterBox_X is an offset from Rect.X; the title is drawn in the space to its left.
    ''' </summary>
    Public ParameterBox_X As Integer = 50
    Public Title As String
    Public Units As String
    Public Font As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)

    Public Event ValueChanged(ByVal Sender As Object, ByVal NewValue As Single)

    Private MM_Dragging As Boolean
    Private MM_StartY As Integer
    Private MM_StartValue As Double

    Public Sub New(ByVal Title As String, ByVal Units As String)
        MyBase.New()
        Name = "TextParameter"
        Me.Title = Title
        Me.Units = Units
    End Sub

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub
        MM_Dragging = True
        MM_StartY = e.Y
        MM_StartValue = CurValue
        HandlingMouseDown = True
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not MM_Dragging Then Exit Sub
        ' For example, Min -12, Max 12, starting at 0 and dragged 50 px up gives 0 + 50 * 24 / 200
        ' = 6. Ordering the bounds with Min and Max lets a reversed range work as well.
        Dim NewValue As Double = UtilFunctions.FixBound(MM_StartValue + (MM_StartY - e.Y) * (MaxValue - MinValue) / DragRange, Math.Min(MinValue, MaxValue), Math.Max(MinValue, MaxValue))
        ' At a clamped end, further movement raises nothing and causes no redraw.
        If NewValue = CurValue Then Exit Sub
        CurValue = NewValue
        RaiseEvent ValueChanged(Me, CSng(CurValue))
        Redraw()
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MM_Dragging = False
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        ' Math.Max keeps the box width from going negative when ParameterBox_X is larger than the
        ' control's width.
        Dim Box As New Rectangle(Rect.X + ParameterBox_X, Rect.Y, Math.Max(0, Rect.Width - ParameterBox_X), Rect.Height)
        ' No display multiplier is applied here; CurValue is formatted directly.
        Dim txt As String = Format(CurValue, FormatString)
        If Units <> "" Then txt &= " " & Units
        Using sf As StringFormat = GFLabel.GetStringFormat(ContentAlignment.MiddleLeft)
            e.Graphics.DrawString(Title, Font, Brushes.Black, New RectangleF(Rect.X, Rect.Y, ParameterBox_X, Rect.Height), sf)
        End Using
        e.Graphics.FillRectangle(Brushes.White, Box)
        e.Graphics.DrawRectangle(Pens.Gray, Box.X, Box.Y, Box.Width - 1, Box.Height - 1)
        Using sf As StringFormat = GFLabel.GetStringFormat(ContentAlignment.MiddleRight)
            ' The text area is 2 px narrower than the box so right-aligned text stays clear of the
            ' border.
            e.Graphics.DrawString(txt, Font, Brushes.Black, New RectangleF(Box.X, Box.Y, Box.Width - 2, Box.Height), sf)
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
        ParameterBox_X = DPI.ScaleX(ParameterBox_X)
    End Sub
End Class
