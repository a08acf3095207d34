''' <summary>
''' Draws a clickable button on a shared container surface and turns the container's mouse events
''' into its own MouseDown, MouseUp and Click events. The mouse handlers move CurMode between
''' Normal, Highlighted and Clicked and call Redraw. Handler_Paint then picks the shadow, fill
''' brush, border pen and a one-pixel press shift from that mode and from Style and Shape. Fill
''' brushes are built in Handler_Paint and cached in wBrush and wBrushHighLight. SetColor, the
''' BackColor setters and Handler_OffsetRectangle dispose them and clear wBrush, so the next paint
''' rebuilds both for the current colours and rectangle. Fonts and border widths set through
''' properties are scaled when ManageDPI is set, and ScaleByDPI rescales the stored font, rectangle
''' and border.
''' </summary>
Public Class GFButton
    Inherits GFControlClass
    ''' <summary>
    ''' When true and Style is Default, Handler_Paint draws an offset outline behind the face in
    ''' every mode except Clicked.
    ''' </summary>
    Public DropShadow As Boolean = True
    ''' <summary>
    ''' Horizontal placement of Text; RightIfDoesntFit is resolved at paint time to either Right or
    ''' Center.
    ''' </summary>
    Public TextAlignment As Alignment = Alignment.Center

    Public Enum Alignment
        Center = 0
        Left = 1
        Right = 2
        RightIfDoesntFit = 3
    End Enum

    ''' <summary>
    ''' Visual state kept in CurMode: Highlighted while hovered or just released, and Clicked
    ''' between MouseDown and MouseUp.
    ''' </summary>
    Private Enum ModeEnum
        Normal = 0
        Highlighted = 1
        Clicked = 2
    End Enum
    ''' <summary>
    ''' Set by MouseDown and cleared by MouseUp and MouseLeave. MouseUp uses it to tell whether the
    ''' press began on this button and the pointer has not left since.
    ''' </summary>
    Private MouseDownActive As Boolean
#Region "Commmon Color Schema"

    ''' <summary>
    ''' Values repeat: PreActivated, Mute and Solo share the numbers of SkyBlue, Yellow and Green,
    ''' and Highlight shares SkyBlue's, so SetColor gives them those schemes.
    ''' </summary>
    Public Enum GFButtonColor
        [Default] = 0
        SkyBlue = 1
        Yellow = 2
        Green = 3
        Red = 4
        LightGray = 5

        PreActivated = 1
        Mute = 2
        Solo = 3
        ''' <summary>
        ''' Plain and switched-on states of an on/off button: the Default and SkyBlue schemes.
        ''' </summary>
        Normal = 0
        Highlight = 1
    End Enum
    ''' <summary>
    ''' Backgrounds of the Default and LightGray schemes. They are also the starting values of
    ''' wBackColor1 and wBackColor2, which are declared further down; field initializers run in
    ''' declaration order, so these are set first.
    ''' </summary>
    Private DefaultColor1 As Color = Color.FromArgb(100, Color.White)
    Private DefaultColor2 As Color = Color.FromArgb(100, Color.Gray)
    ''' <summary>
    ''' Compares ARGB values rather than Color structures, so a colour built from the same
    ''' components counts as equal. It is true after SetColor(Default), after SetColor(LightGray),
    ''' or with the initial colours.
    ''' </summary>
    Public ReadOnly Property UsingDefaultColor() As Boolean
        Get
            If wBackColor1.ToArgb() = DefaultColor1.ToArgb AndAlso _
                wBackColor2.ToArgb() = DefaultColor2.ToArgb Then Return True

            Return False
        End Get

    End Property

    ''' <summary>
    ''' Replaces the two background colours and the border pen, then drops the cached fill brushes
    ''' so Handler_Paint rebuilds them. Indexes outside 0 to 5 match no case and only drop the
    ''' brushes. The border highlight pen is left unchanged.
    ''' </summary>
    Public Sub SetColor(ByVal ColorIndex As GFButtonColor)
        Dim oldBorderPen As Pen = wBorderPen
        Select Case ColorIndex
            Case GFButtonColor.LightGray
                wBackColor1 = Color.FromArgb(100, Color.White)
                wBackColor2 = Color.FromArgb(100, Color.Gray)
                wBorderPen = New Pen(Color.FromArgb(100, 120, 120, 120), DpiX(1))
            Case GFButtonColor.Default
                wBackColor1 = Color.FromArgb(100, Color.White)
                wBackColor2 = Color.FromArgb(100, Color.Gray)
                wBorderPen = New Pen(Color.FromArgb(255, 120, 120, 160), DpiX(1))
            Case GFButtonColor.SkyBlue
                wBackColor1 = Color.FromArgb(180, Color.AliceBlue)
                wBackColor2 = Color.FromArgb(180, Color.DodgerBlue)
                wBorderPen = New Pen(Color.Blue, DpiX(1))
            Case GFButtonColor.Yellow
                wBackColor1 = Color.FromArgb(180, Color.LightYellow)
                wBackColor2 = Color.FromArgb(180, Color.Gold)
                wBorderPen = New Pen(Color.DarkGoldenrod, DpiX(1))
            Case GFButtonColor.Green
                wBackColor1 = Color.FromArgb(180, Color.LightGreen)
                wBackColor2 = Color.FromArgb(180, Color.OliveDrab)
                wBorderPen = New Pen(Color.DarkGreen, DpiX(1))
            Case GFButtonColor.Red
                wBackColor1 = Color.FromArgb(180, Color.LightCoral)
                wBackColor2 = Color.FromArgb(180, Color.Crimson)
                wBorderPen = New Pen(Color.DarkRed, DpiX(1))
        End Select
        ' The previous pen is disposed only when a case replaced it; with no matching case,
        ' wBorderPen is still the same object and stays in use.
        If oldBorderPen IsNot Nothing AndAlso oldBorderPen IsNot wBorderPen Then oldBorderPen.Dispose()
        If wBrush IsNot Nothing Then wBrush.Dispose()
        If wBrushHighLight IsNot Nothing Then wBrushHighLight.Dispose()
        ' Clearing wBrush alone triggers the rebuild, because Handler_Paint tests only wBrush and
        ' then recreates both brushes.
        wBrush = Nothing
    End Sub

#End Region

    Public Enum ButtonStyle
        [Default] = 0
        Flat = 1
    End Enum

    Public Enum ButtonShape
        Rectangle = 0
        RoundedRectangle = 1
        Ellipse = 2
    End Enum


    Public RoundBorders As Boolean = True
    ''' <summary>
    ''' Default style shrinks the face by two pixels to make room for the shadow and the press
    ''' shift. Flat uses the full Rect, draws no shadow, and fills with the click brush while
    ''' pressed.
    ''' </summary>
    Public Style As ButtonStyle = ButtonStyle.Default
    ''' <summary>
    ''' Selects the drawing branch in wDrawRectangle and wFillRectangle.
    ''' </summary>
    Public Shape As ButtonShape = ButtonShape.RoundedRectangle
    ''' <summary>
    ''' In Visual Basic, Nothing compares equal to "", so either value skips text drawing in
    ''' Handler_Paint.
    ''' </summary>
    Public Text As String
    ''' <summary>
    ''' Both helpers scale a size only when ManageDPI is set.
    ''' </summary>
    Private Function DpiY(ByVal value As Integer) As Integer
        If ManageDPI Then Return DPI.ScaleY(value)
        Return value
    End Function
    Private Function DpiX(ByVal value As Integer) As Integer
        If ManageDPI Then Return DPI.ScaleX(value)
        Return value
    End Function


#Region "Properties"
    ''' <summary>
    ''' Uses pixel units, so the size is not converted by the graphics resolution. The Font setter
    ''' and ScaleByDPI replace this object rather than changing it.
    ''' </summary>
    Public wFont As New Font("MS Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)


    Public Property Font() As Font
        Get
            Return wFont
        End Get
        Set(ByVal value As Font)
            ' The assigned font is rebuilt from its family name at DPI.ScaleY of its size, in
            ' pixels and in Regular style, so bold or italic in value is not kept. Without
            ' ManageDPI the object itself is stored.
            If ManageDPI Then
                Dim wfontname As String = value.FontFamily.Name.ToString
                wFont = New Font(wfontname, DPI.ScaleY(value.Size), FontStyle.Regular, GraphicsUnit.Pixel)
            Else
                wFont = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Sets both pens to one width. The getter reads only wBorderPen, and Handler_Paint copies that
    ''' width onto whichever pen it draws the border with.
    ''' </summary>
    Public Property BorderWidth() As Single
        Get
            Return wBorderPen.Width
        End Get
        Set(ByVal value As Single)
            If ManageDPI Then value = DPI.ScaleX(value)
            wBorderPen.Width = value
            wBorderHighlightPen.Width = value
        End Set
    End Property


    ''' <summary>
    ''' This fill is used only when Style is Flat and the button is Clicked; each set creates a new
    ''' SolidBrush.
    ''' </summary>
    Public Property ClickBackground() As Color
        Get
            Return wClickBackground
        End Get
        Set(ByVal value As Color)
            wBrushClick = New SolidBrush(value)
            wClickBackground = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' DrawString uses the brush made here. The constructor sets this property, so wFontBrush
    ''' exists before the first paint.
    ''' </summary>
    Public Property FontColor() As Color
        Get
            Return wFontColor
        End Get
        Set(ByVal value As Color)
            wFontColor = value
            wFontBrush = New SolidBrush(value)
        End Set
    End Property

    ''' <summary>
    ''' Keeps a copy in wEnabled as well as passing the value to the base class.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            wEnabled = value
            MyBase.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Passed to the container's ToolTip by SetToolTip; an empty string means none is registered.
    ''' </summary>
    Public Shadows ToolTip As String
    ''' <summary>
    ''' Creates shadowPen from shadowColor, which its field initializer has already set.
    ''' BorderWidth, FontColor and ClickBackground are assigned through their properties, so DPI
    ''' scaling and brush creation happen the same way as in later assignments.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Name = "Button"
        shadowPen = New Pen(shadowColor, DPI.ScaleX(2))
        shadowPen.LineJoin = Drawing2D.LineJoin.Bevel
        wBorderPen.LineJoin = Drawing2D.LineJoin.Bevel
        wBorderHighlightPen.LineJoin = Drawing2D.LineJoin.Bevel
        BorderWidth = 1
        FontColor = Color.Black
        ClickBackground = Color.White
    End Sub
    Public Sub New(ByVal Text As String, ByVal ToolTipText As String)
        ' Chains to the parameterless constructor first, so pens and brushes exist before Text and
        ' ToolTip are set.
        Me.New()
        Me.Text = Text
        Me.ToolTip = ToolTipText
    End Sub


    Private wEnabled As Boolean
#Region "Properties"
    Public Property BorderColor() As Color
        Get
            Return wBorderPen.Color
        End Get
        Set(ByVal value As Color)
            wBorderPen.Color = value
        End Set
    End Property

    Public Property BorderHighlightColor() As Color
        Get
            Return wBorderHighlightPen.Color
        End Get
        Set(ByVal value As Color)
            wBorderHighlightPen.Color = value
        End Set
    End Property

    ''' <summary>
    ''' Either background setter drops the cached brushes, so the next paint uses the new colour.
    ''' </summary>
    Public Property BackColor1() As Color
        Get
            Return wBackColor1
        End Get
        Set(ByVal value As Color)
            wBackColor1 = value
            If wBrush IsNot Nothing Then wBrush.Dispose()
            wBrush = Nothing
        End Set
    End Property
    Public Property BackColor2() As Color
        Get
            Return wBackColor2
        End Get
        Set(ByVal value As Color)
            wBackColor2 = value
            If wBrush IsNot Nothing Then wBrush.Dispose()
            wBrush = Nothing
        End Set
    End Property
#End Region
    ' --------------------------------------------------
    ' Button Design
    ' --------------------------------------------------
#Region "Button Design"
    ''' <summary>
    ''' Black at alpha 50, so the shadow darkens what lies under it without hiding it.
    ''' </summary>
    Private shadowColor As Color = Color.FromArgb(50, Color.Black)
    Private shadowPen As Pen
    Private wBorderPen As New Pen(Color.FromArgb(255, 120, 120, 160), 1.0F)
    ''' <summary>
    ''' Used for the border whenever CurMode is not Normal.
    ''' </summary>
    Private wBorderHighlightPen As New Pen(Color.DodgerBlue)
    ''' <summary>
    ''' Cached fill for Normal mode. Nothing means Handler_Paint must rebuild both this brush and
    ''' wBrushHighLight from the current colours and rectangle.
    ''' </summary>
    Private wBrush As Brush
    Private wBrushHighLight As Brush
    Private wBrushClick As Brush

    Private wFontBrush As Brush
    Private wFontColor As Color
    Private wClickBackground As Color


    Private wBackColor1 As Color = DefaultColor1
    Private wBackColor2 As Color = DefaultColor2

    ''' <summary>
    ''' Starts as Normal, the enum's zero value.
    ''' </summary>
    Private CurMode As ModeEnum

    ''' <summary>
    ''' Rescales the font size while keeping its style, then Rect and the border width. With
    ''' KeepPosition set, only the size changes and the location stays. The highlight pen is not
    ''' scaled here because Handler_Paint copies wBorderPen's width onto it.
    ''' </summary>
    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        Dim wfontname As String = wFont.FontFamily.Name.ToString
        wFont = New Font(wfontname, DPI.ScaleY(wFont.Size), wFont.Style, GraphicsUnit.Pixel)
        If KeepPosition = False Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If

        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)
        wBorderPen.Width = DPI.ScaleY(wBorderPen.Width)


    End Sub

    Public Overrides Sub SetToolTip(ByVal Sender As GFControlContainer, ByVal wToolTip As System.Windows.Forms.ToolTip)
        ' The tooltip is attached to the whole container control passed in as Sender.
        If Me.ToolTip <> "" Then wToolTip.SetToolTip(Sender, Me.ToolTip)
    End Sub

    ''' <summary>
    ''' Gradient brushes are bound to the rectangle they were built with, so after the button moves
    ''' they are dropped to force a rebuild at the new place. addX and addY are not read.
    ''' </summary>
    Public Overrides Sub Handler_OffsetRectangle(ByVal addX As Integer, ByVal addY As Integer)
        If wBrush IsNot Nothing Then wBrush.Dispose()
        If wBrushHighLight IsNot Nothing Then wBrushHighLight.Dispose()
        wBrush = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Draws the drop shadow, face, border and text in that order, all from Rect in container
    ''' coordinates. Transforms are reset or replaced between stages, so each stage starts from a
    ''' known origin.
    ''' </summary>
    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        e.Graphics.ResetTransform()

        Dim wRect As Rectangle = Rect
        If Style = ButtonStyle.Default Then
            ' Leaves room inside Rect for the one-pixel shadow offset and the one-pixel press
            ' shift.
            wRect.Height -= DPI.ScaleX(2)
            wRect.Width -= DPI.ScaleY(2)
        End If

        If DropShadow Then
            If Style = ButtonStyle.Default Then
                ' The shadow is skipped while Clicked because the face itself is shifted onto that
                ' spot further down.
                If CurMode <> ModeEnum.Clicked Then
                    'Center the button.
                    e.Graphics.TranslateTransform(DPI.ScaleX(1), DPI.ScaleY(1))
                    Dim wRect2 As Rectangle = wRect
                    wRect2.Offset(DPI.ScaleX(2), DPI.ScaleY(2))
                    ' For plain rectangles, the clip keeps only the part of the shadow outline
                    ' inside a copy of the face shifted two pixels down and right. Other shapes
                    ' draw the whole shifted outline.
                    If Shape = ButtonShape.Rectangle Then e.Graphics.SetClip(wRect2, Drawing2D.CombineMode.Intersect)
                    wDrawRectangle(e, shadowPen, wRect)
                    ResetClip(e.Graphics)
                End If
            End If
        End If

        If wBrush Is Nothing Then
            ' Equal colours give solid brushes. Otherwise the brushes are vertical gradients from
            ' BackColor1 at the top of wRect to BackColor2 at the bottom. The highlight brush uses
            ' the same colours passed through ColorsUtil.AddRGB with 40, 40 and 50.
            If wBackColor1.ToArgb = wBackColor2.ToArgb Then
                wBrush = New SolidBrush(wBackColor1)
                wBrushHighLight = New SolidBrush(ColorsUtil.AddRGB(wBackColor1, 40, 40, 50))
            Else
                wBrush = New Drawing2D.LinearGradientBrush(wRect, wBackColor1, wBackColor2, Drawing2D.LinearGradientMode.Vertical)
                wBrushHighLight = New Drawing2D.LinearGradientBrush(wRect, ColorsUtil.AddRGB(wBackColor1, 40, 40, 50), ColorsUtil.AddRGB(wBackColor2, 40, 40, 50), Drawing2D.LinearGradientMode.Vertical)
            End If
        End If

        ' Resetting removes the shadow's one-pixel translation. While Clicked in Default style,
        ' the face is drawn one pixel down and right instead.
        If CurMode <> ModeEnum.Clicked Then
            e.Graphics.ResetTransform()
        Else
            If Style = ButtonStyle.Default Then
                e.Graphics.TranslateTransform(DPI.ScaleX(1), DPI.ScaleY(1))
            End If
        End If

        ' Normal uses wBrush and Clicked in Flat style uses the click brush. Highlighted, and
        ' Clicked in Default style, use the highlight brush.
        If CurMode = ModeEnum.Normal Then
            wFillRectangle(e, wBrush, wRect)
        ElseIf CurMode = ModeEnum.Clicked And Style = ButtonStyle.Flat Then
            wFillRectangle(e, wBrushClick, wRect)
        Else
            wFillRectangle(e, wBrushHighLight, wRect)
        End If

        Dim wPen As Pen = wBorderPen
        If CurMode <> ModeEnum.Normal Then wPen = wBorderHighlightPen
        wPen.Width = wBorderPen.Width
        wDrawRectangle(e, wPen, wRect)

        ' Draw the actual text.
        If Text = "" Then Exit Function

        ' The text clip is Rect narrowed by one pixel on the left and two on the right (X+1,
        ' width-3), intersected with any clip still in effect, so long text is cut inside the
        ' border.
        Dim wTextRect As Rectangle = Rect
        wTextRect.X += DpiX(1)
        wTextRect.Width -= DpiX(3)
        e.Graphics.SetClip(wTextRect, Drawing2D.CombineMode.Intersect)

        Dim wOff As Integer = 0
        ' In Default style the text moves up by one scaled pixel. Left alignment also moves it one
        ' pixel right, while Center and Right move it one pixel left.
        If Style = ButtonStyle.Default Then wOff = 1

        Dim wSize As SizeF = e.Graphics.MeasureString(Text, wFont)
        ' From here on, text positions are relative to the button's top-left corner.
        e.Graphics.TranslateTransform(Rect.Left, Rect.Top)

        Dim wAlign As Alignment = TextAlignment
        ' Example in Default style with Rect.Width 80: text 100 wide does not fit, so Right gives
        ' x = 80 - 100 - 1 = -21; its start is clipped and its end stays visible. Text 60 wide is
        ' centred at x = 40 - 30 - 1 = 9.
        If Me.TextAlignment = Alignment.RightIfDoesntFit Then
            If wSize.Width > Rect.Width Then
                wAlign = Alignment.Right
            Else
                wAlign = Alignment.Center
            End If
        End If

        Select Case wAlign
            Case Alignment.Left
                e.Graphics.DrawString(Text, wFont, wFontBrush, DPI.ScaleX(wOff), Rect.Height / 2 - wSize.Height / 2 - DPI.ScaleY(wOff))
            Case Alignment.Center
                e.Graphics.DrawString(Text, wFont, wFontBrush, Rect.Width / 2 - wSize.Width / 2 - DPI.ScaleX(wOff), Rect.Height / 2 - wSize.Height / 2 - DPI.ScaleY(wOff))
            Case Alignment.Right
                e.Graphics.DrawString(Text, wFont, wFontBrush, Rect.Width - wSize.Width - DPI.ScaleX(wOff), Rect.Height / 2 - wSize.Height / 2 - DPI.ScaleY(wOff))
        End Select

        e.Graphics.ResetTransform()
    End Function

    ''' <summary>
    ''' For RoundedRectangle, draws four separate edges, each stopping one pixel short of the
    ''' corners, so the corner pixels stay empty.
    ''' </summary>
    Private Sub wDrawRectangle(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal wPen As Pen, ByRef wRect As Rectangle)
        Select Case Shape
            Case ButtonShape.Rectangle
                e.Graphics.DrawRectangle(wPen, wRect)
            Case ButtonShape.Ellipse
                e.Graphics.DrawEllipse(wPen, wRect)
            Case ButtonShape.RoundedRectangle
                ' radious 1 at corners
                e.Graphics.DrawLine(wPen, wRect.X + 1, wRect.Y, wRect.Right - 1, wRect.Y)
                e.Graphics.DrawLine(wPen, wRect.Right, wRect.Y + 1, wRect.Right, wRect.Bottom - 1)
                e.Graphics.DrawLine(wPen, wRect.Right - 1, wRect.Bottom, wRect.Left + 1, wRect.Bottom)
                e.Graphics.DrawLine(wPen, wRect.X, wRect.Bottom - 1, wRect.X, wRect.Top + 1)
        End Select
    End Sub
    ''' <summary>
    ''' For RoundedRectangle, the fill is inset by one pixel on every side so it sits inside the
    ''' four edges drawn by wDrawRectangle.
    ''' </summary>
    Private Sub wFillRectangle(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal wBrush As Brush, ByRef wRect As Rectangle)
        Select Case Shape
            Case ButtonShape.Rectangle
                e.Graphics.FillRectangle(wBrush, wRect)
            Case ButtonShape.Ellipse
                e.Graphics.FillEllipse(wBrush, wRect)
            Case ButtonShape.RoundedRectangle
                ' radious 1 at corners
                e.Graphics.FillRectangle(wBrush, wRect.X + 1, wRect.Y + 1, wRect.Width - 2, wRect.Height - 2)
        End Select
    End Sub

    ''' <summary>
    ''' Click is raised from Handler_MouseUp instead, so this handler does nothing.
    ''' </summary>
    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MouseDownActive = True
        CurMode = ModeEnum.Clicked
        Redraw()
        RaiseEvent MouseDown(Me, e)
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    ''' <summary>
    ''' The button stays Highlighted only if the press started here and the pointer has not left
    ''' since; otherwise it becomes Normal. Redraw and MouseUp come before Click. Click is raised
    ''' for any left-button release reaching this handler, with KeyEventArgs carrying Keys.LButton.
    ''' </summary>
    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If MouseDownActive Then
            CurMode = ModeEnum.Highlighted
        Else
            CurMode = ModeEnum.Normal
        End If

        Dim Pressed As Boolean = False
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Pressed = True
        End If
        MouseDownActive = False

        Redraw()

        RaiseEvent MouseUp(Me, e)
        If Pressed Then
            RaiseEvent Click(New KeyEventArgs(Keys.LButton))
        End If
    End Sub

    Public Overrides Sub Handler_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        CurMode = ModeEnum.Highlighted
        Redraw()
    End Sub

    ''' <summary>
    ''' Clearing MouseDownActive means a button released after the pointer left and came back ends
    ''' in Normal rather than Highlighted.
    ''' </summary>
    Public Overrides Sub Handler_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        CurMode = ModeEnum.Normal
        MouseDownActive = False
        Redraw()
    End Sub

    ''' <summary>
    ''' Carries KeyEventArgs instead of mouse arguments, so handlers learn only that the left button
    ''' was used.
    ''' </summary>
    Public Event Click(ByVal Button As System.Windows.Forms.KeyEventArgs)
    Public Event MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
End Class
