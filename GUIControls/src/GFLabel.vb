''' <summary>
''' Owner-drawn text label. It takes no part in the strip's logic: clicks on it are passed to its
''' owner through MouseUp.
''' </summary>
Public Class GFLabel
    Inherits GFControlClass

    Public Text As String = ""
    ''' <summary>
    ''' The size is in pixels, so only ScaleByDPI adapts it to the screen.
    ''' </summary>
    Public Font As New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel)
    Public TextAlign As ContentAlignment = ContentAlignment.MiddleLeft

    ''' <summary>
    ''' Keeping a SolidBrush rather than a Brush lets ForegroundColor read back its Color.
    ''' </summary>
    Private wForegroundBrush As New SolidBrush(Color.Black)

    Public Event MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    Public Sub New()
        MyBase.New()
        Name = "Label"
    End Sub
    ''' <summary>
    ''' This chains to New(), so every label is named "Label"; the alignment constructor in turn
    ''' chains to this one.
    ''' </summary>
    Public Sub New(ByVal Text As String)
        Me.New()
        Me.Text = Text
    End Sub
    Public Sub New(ByVal Text As String, ByVal Align As ContentAlignment)
        Me.New(Text)
        Me.TextAlign = Align
    End Sub

    Public Property ForegroundColor() As Color
        Get
            Return wForegroundBrush.Color
        End Get
        Set(ByVal value As Color)
            ' A new brush replaces the old one, so the getter returns the colour just set.
            wForegroundBrush = New SolidBrush(value)
        End Set
    End Property

    ''' <summary>
    ''' Click, press and move are ignored. A label reacts only to a release, which it reports to its
    ''' owner.
    ''' </summary>
    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The label itself is passed as sender, not the sender the container gave, so the owner
        ' can tell which label was clicked.
        RaiseEvent MouseUp(Me, e)
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        ' An empty label draws nothing at all. The label never fills a background, even when it
        ' has text.
        If Text = "" Then Return False
        ' The text is clipped to Rect; TextAlign picks one of the nine anchor points.
        Using sf As StringFormat = GetStringFormat(TextAlign)
            e.Graphics.DrawString(Text, Font, wForegroundBrush, New RectangleF(Rect.X, Rect.Y, Rect.Width, Rect.Height), sf)
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Maps a ContentAlignment onto the horizontal and vertical StringAlignment pair.
    ''' </summary>
    Friend Shared Function GetStringFormat(ByVal Align As ContentAlignment) As StringFormat
        ' NoWrap with EllipsisCharacter keeps the text on one line and ends text too long for Rect
        ' with an ellipsis.
        Dim sf As New StringFormat(StringFormatFlags.NoWrap)
        sf.Trimming = StringTrimming.EllipsisCharacter
        Select Case Align
            Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                sf.Alignment = StringAlignment.Near
            Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                sf.Alignment = StringAlignment.Center
            ' Case Else takes the three Right alignments, and any other value, as right-aligned.
            Case Else
                sf.Alignment = StringAlignment.Far
        End Select
        Select Case Align
            Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                sf.LineAlignment = StringAlignment.Near
            Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                sf.LineAlignment = StringAlignment.Center
            ' Case Else takes the Bottom row.
            Case Else
                sf.LineAlignment = StringAlignment.Far
        End Select
        ' The caller owns the returned StringFormat and must dispose it, as the Using blocks in
        ' the Handler_Paint methods do.
        Return sf
    End Function

    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        ' CInt rounds a fractional size before scaling. Each call scales the current font and Rect
        ' again.
        Font = New Font(Font.FontFamily.Name, DPI.ScaleY(CInt(Font.Size)), Font.Style, GraphicsUnit.Pixel)
        If Not KeepPosition Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If
        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)
    End Sub
End Class
