Imports GUIControls

''' <summary>
''' One quick effect on the main window's Effects tab: a title, a short description and five
''' buttons. Buttons 0 to 2 pick the effect's presets, 3 stands for custom settings and 4 takes
''' the effect off (frmMain loads or removes the effect named by Tag). SelectedButtonIndex marks the
''' current choice, -1 for none. A GFControlContainer whose buttons are GFButtons.
''' </summary>
Public Class GFEffectPanel
    Inherits GFControlContainer

    ''' <summary>
    ''' Raised after SelectedButtonIndex already holds the clicked index, so a handler reading it
    ''' sees the new choice; clicking the button that is already selected raises it again.
    ''' </summary>
    Public Event ButtonClicked(ByVal Sender As GFEffectPanel, ByVal Index As Integer)

    ''' <summary>
    ''' Indexed by button number in the constructor's loop over Buttons, so it needs at least as
    ''' many entries as Buttons has.
    ''' </summary>
    Private Shared ReadOnly ButtonCaptions() As String = {"Low", "Mid", "High", "Custom", "Off"}

#Region "Declarations"
    ''' <summary>
    ''' Buttons(4) gives five slots, 0 to 4; Buttons.Length (5) drives construction, layout,
    ''' UpdateButtons and the range check in SelectedButtonIndex.
    ''' </summary>
    Private Buttons(4) As GFButton
    ''' <summary>
    ''' Nothing until the constructor creates it, which is why OnResize lays nothing out before
    ''' then.
    ''' </summary>
    Private Background As BackgroundCtrl

    Private wTitle As String = ""
    Private wDescription As String = ""
    Private wBackColor1 As Color = Color.White
    Private wBackColor2 As Color = Color.White
    Private wBorderColor As Color = Color.SteelBlue
    Private wButtonsColor As Color = Color.Navy
    Private wButtonsBackColor As Color = Color.Yellow
    Private wSelectedButtonIndex As Integer = -1

    ''' <summary>
    ''' These fonts are read by BackgroundCtrl through Panel at paint time; ButtonFont is handed to
    ''' each button once, in the constructor.
    ''' </summary>
    Private TitleFont As New Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel)
    Private DescriptionFont As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)
    Private ButtonFont As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
#End Region

    ''' <summary>
    ''' Gradient, border, title and description, painted under the buttons.
    ''' </summary>
    Private Class BackgroundCtrl
        Inherits GFControlClass

        ''' <summary>
        ''' Set by the panel's constructor; painting reads the title, description, colours and fonts
        ''' through it.
        ''' </summary>
        Public Panel As GFEffectPanel

        Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
            Dim g As Graphics = e.Graphics
            ' An empty Rect is skipped, since a LinearGradientBrush cannot be built on a zero-size
            ' rectangle.
            If Rect.Width <= 0 OrElse Rect.Height <= 0 Then Return False

            Using Fill As New Drawing2D.LinearGradientBrush(Rect, Panel.BackColor1, Panel.BackColor2, Drawing2D.LinearGradientMode.Horizontal), Border As New Pen(Panel.BorderColor)
                g.FillRectangle(Fill, Rect)
                ' DrawRectangle covers Width + 1 pixels, so one is taken off each size to keep the
                ' border's right and bottom edges inside Rect.
                g.DrawRectangle(Border, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
            End Using

            Dim Margin As Integer = 4
            g.DrawString(Panel.Title, Panel.TitleFont, Brushes.Black, Rect.X + Margin, Rect.Y + Margin)
            ' One line of title height, measured from "X" and not from the title itself, so the
            ' description's offset does not depend on the title text.
            Dim TitleHeight As Integer = CInt(g.MeasureString("X", Panel.TitleFont).Height)
            g.DrawString(Panel.Description, Panel.DescriptionFont, Brushes.DimGray, Rect.X + Margin, Rect.Y + Margin + TitleHeight + 2)
            Return False
        End Function

        ''' <summary>
        ''' The background takes no mouse input; the buttons above it receive the clicks.
        ''' </summary>
        Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
        End Sub
        Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        End Sub
        Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        End Sub
        Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        End Sub
        ''' <summary>
        ''' Left empty, matching the panel's choice to lay out in fixed pixels.
        ''' </summary>
        Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        End Sub
    End Class

    Public Sub New()
        MyBase.New()
        ' The panel lays its parts out in pixels from its own size.
        ManageDPI = False

        Background = New BackgroundCtrl
        Background.Panel = Me
        ' zOrder -1 against the buttons' 1 keeps the background under them.
        Background.zOrder = -1
        AddControl(Background)

        For I As Integer = 0 To Buttons.Length - 1
            ' A fresh copy per pass, because the lambda would otherwise share the single loop
            ' variable, which holds 5 after the loop; every button would then report 5, and
            ' SelectedButtonIndex would turn that into -1.
            Dim Index As Integer = I
            Dim Btn As New GFButton(ButtonCaptions(I), "")
            Btn.Font = ButtonFont
            Btn.DropShadow = False
            Btn.zOrder = 1
            AddHandler Btn.Click, Sub(Button As KeyEventArgs) OnButtonClick(Index)
            Buttons(I) = Btn
            AddControl(Btn)
        Next

        ' Applies the colours before the first paint; LayoutControls uses the size at this point,
        ' and OnResize lays the panel out again once it is sized.
        UpdateButtons()
        LayoutControls()
    End Sub

#Region "Properties"
    Public Property Title() As String
        Get
            Return wTitle
        End Get
        Set(ByVal value As String)
            wTitle = value
            ' BackgroundCtrl reads the title at paint time, so a repaint is all a change needs.
            Invalidate()
        End Set
    End Property

    Public Property Description() As String
        Get
            Return wDescription
        End Get
        Set(ByVal value As String)
            wDescription = value
            Invalidate()
        End Set
    End Property

    Public Property BackColor1() As Color
        Get
            Return wBackColor1
        End Get
        Set(ByVal value As Color)
            wBackColor1 = value
            Invalidate()
        End Set
    End Property

    Public Property BackColor2() As Color
        Get
            Return wBackColor2
        End Get
        Set(ByVal value As Color)
            wBackColor2 = value
            Invalidate()
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return wBorderColor
        End Get
        Set(ByVal value As Color)
            wBorderColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Text and border colour of the buttons.
    ''' </summary>
    Public Property ButtonsColor() As Color
        Get
            Return wButtonsColor
        End Get
        Set(ByVal value As Color)
            wButtonsColor = value
            ' The colours are copied into each button rather than read when painting, so every
            ' change must go through UpdateButtons.
            UpdateButtons()
        End Set
    End Property

    ''' <summary>
    ''' Fill of the selected button.
    ''' </summary>
    Public Property buttonsBackColor() As Color
        Get
            Return wButtonsBackColor
        End Get
        Set(ByVal value As Color)
            wButtonsBackColor = value
            UpdateButtons()
        End Set
    End Property

    ''' <summary>
    ''' The highlighted button, 0 to 4, or -1 for none. Values outside that range select none.
    ''' </summary>
    Public Property SelectedButtonIndex() As Integer
        Get
            Return wSelectedButtonIndex
        End Get
        Set(ByVal value As Integer)
            ' For example 7 or -3 both become -1, which clears the highlight.
            If value < 0 OrElse value >= Buttons.Length Then value = -1
            wSelectedButtonIndex = value
            UpdateButtons()
        End Set
    End Property
#End Region

    Private Sub OnButtonClick(ByVal Index As Integer)
        SelectedButtonIndex = Index
        RaiseEvent ButtonClicked(Me, Index)
    End Sub

    Private Sub UpdateButtons()
        For I As Integer = 0 To Buttons.Length - 1
            ' Both gradient ends get the same colour, so the selected button is filled flat and
            ' the others are plain white.
            Dim Fill As Color = If(I = wSelectedButtonIndex, wButtonsBackColor, Color.White)
            With Buttons(I)
                .BackColor1 = Fill
                .BackColor2 = Fill
                .FontColor = wButtonsColor
                .BorderColor = wButtonsColor
            End With
        Next
        Invalidate()
    End Sub

    ''' <summary>
    ''' The buttons sit in a row at the top right, beside the title; the description fills the rest.
    ''' </summary>
    Private Sub LayoutControls()
        Dim Margin As Integer = 4
        Dim ButtonWidth As Integer = 36
        Dim ButtonHeight As Integer = 18
        Background.Rect = New Rectangle(0, 0, ClientSize.Width, ClientSize.Height)

        ' The row is right-aligned: with a width of 300, X = 300 - 4 - 5 * 38 = 106, the buttons
        ' start at 106, 144, 182, 220 and 258, and the last one ends at 294. A panel narrower than
        ' 194 pixels gives a negative X.
        Dim X As Integer = ClientSize.Width - Margin - Buttons.Length * (ButtonWidth + 2)
        For I As Integer = 0 To Buttons.Length - 1
            Buttons(I).Rect = New Rectangle(X + I * (ButtonWidth + 2), Margin, ButtonWidth, ButtonHeight)
        Next
    End Sub

    Protected Overrides Sub OnResize(ByVal eventargs As System.EventArgs)
        MyBase.OnResize(eventargs)
        ' Resize may arrive while the base constructor is still running, before Background exists.
        If Background IsNot Nothing Then LayoutControls()
        Invalidate()
    End Sub

End Class
