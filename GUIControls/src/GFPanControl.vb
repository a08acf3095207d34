''' <summary>
''' Horizontal pan slider: Value runs from -1 (left) through 0 (centre) to 1 (right). A left drag
''' moves the value by 2 for the full width of the control, relative to where it started.
''' </summary>
Public Class GFPanControl
    Inherits GFControlClass

    Public BackBrush As Brush
    ''' <summary>
    ''' Colour of the bar drawn from the centre to the current value.
    ''' </summary>
    Public ValueBarColor As Color
    Public TextColorBrush As Brush
    Public BorderPen As Pen
    Public Font As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)

    Public Event ValueChanged(ByVal NewValue As Double)

    Private wValue As Double
    Private MM_Dragging As Boolean
    Private MM_StartX As Integer
    Private MM_StartValue As Double

    Public Sub New()
        MyBase.New()
        Name = "PanControl"
        SetDefaultColors()
    End Sub

    Public Property Value() As Double
        Get
            Return wValue
        End Get
        Set(ByVal value As Double)
            wValue = UtilFunctions.FixBound(value, -1.0, 1.0)
        End Set
    End Property

    Public Sub SetDefaultColors()
        BackBrush = New SolidBrush(Color.FromArgb(70, 70, 80))
        ValueBarColor = Color.LimeGreen
        TextColorBrush = Brushes.White
        BorderPen = New Pen(Color.Black)
        ScaleBorderPen_by_DPI()
    End Sub

    Public Sub ScaleBorderPen_by_DPI()
        If ManageDPI Then BorderPen.Width = CSng(DPI.ScaleX_Float(BorderPen.Width))
    End Sub

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub
        MM_Dragging = True
        MM_StartX = e.X
        MM_StartValue = wValue
        ' The container keeps sending moves to this control until the button is released.
        HandlingMouseDown = True
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not MM_Dragging OrElse Rect.Width <= 0 Then Exit Sub
        ' Example: width 40, dragged 10 px right from centre gives 0.5.
        Dim NewValue As Double = Math.Round(UtilFunctions.FixBound(MM_StartValue + (e.X - MM_StartX) * 2.0 / Rect.Width, -1.0, 1.0), 2)
        If NewValue = wValue Then Exit Sub
        wValue = NewValue
        RaiseEvent ValueChanged(wValue)
        Redraw()
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MM_Dragging = False
    End Sub

    ''' <summary>
    ''' "C" at the centre, otherwise the side and percentage, e.g. -0.5 gives "L 50".
    ''' </summary>
    Private Function GetValueText() As String
        Dim Percent As Integer = CInt(Math.Round(Math.Abs(wValue) * 100))
        If Percent = 0 Then Return "C"
        If wValue < 0 Then Return "L " & Percent
        Return "R " & Percent
    End Function

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        With e.Graphics
            .FillRectangle(BackBrush, Rect)
            Dim CenterX As Integer = Rect.X + Rect.Width \ 2
            Dim ValueX As Integer = Rect.X + CInt((wValue + 1) / 2 * Rect.Width)
            If ValueX <> CenterX Then
                Using PathBrush As New SolidBrush(ValueBarColor)
                    .FillRectangle(PathBrush, Math.Min(CenterX, ValueX), Rect.Y + 2, Math.Abs(ValueX - CenterX), Rect.Height - 4)
                End Using
            End If
            ' Centre marks at the top and bottom edges, clear of the text.
            .DrawLine(Pens.Gray, CenterX, Rect.Y, CenterX, Rect.Y + 2)
            .DrawLine(Pens.Gray, CenterX, Rect.Bottom - 3, CenterX, Rect.Bottom - 1)
            Using sf As StringFormat = GFLabel.GetStringFormat(ContentAlignment.MiddleCenter)
                .DrawString(GetValueText(), Font, TextColorBrush, New RectangleF(Rect.X, Rect.Y, Rect.Width, Rect.Height), sf)
            End Using
            .DrawRectangle(BorderPen, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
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
