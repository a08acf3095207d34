''' <summary>
''' The settings strip at the left of each track in the track editor: the edit mode (cycled by its
''' button), four size buttons and the automation button. A click elsewhere on it raises Clicked.
''' The owner keeps ChannelID to know which channel it belongs to.
''' </summary>
Public Class GFTrackEditSettingsCtrl
    Inherits GFControlClass

    ''' <summary>
    ''' btnEditMode_Click steps through these values with + 1 Mod 4, so the order here is the
    ''' cycling order, and the count must match that 4.
    ''' </summary>
    Public Enum EditModeENUM
        Auto
        Events
        All
        Locked
    End Enum

    ''' <summary>
    ''' The value of each member matches the index of its button in SizeButtons, through CType(i,
    ''' NewSizeEnum) in the constructor.
    ''' </summary>
    Public Enum NewSizeEnum
        Small
        Medium
        Large
        Huge
    End Enum

    ''' <summary>
    ''' This is the width at base scale; the Width property returns it scaled by DPI.
    ''' </summary>
    Public Const WidthDPI96 As Integer = 66

    Public ChannelID As Long
    ''' <summary>
    ''' Selected only changes the background colour in Handler_Paint.
    ''' </summary>
    Public Selected As Boolean

    Public Event ChangeEditMode(ByVal Sender As GFTrackEditSettingsCtrl, ByVal NewMode As EditModeENUM)
    Public Event ChangeViewSize(ByVal Sender As GFTrackEditSettingsCtrl, ByVal NewSize As NewSizeEnum)
    Public Event Clicked(ByVal Sender As GFTrackEditSettingsCtrl, ByVal Button As System.Windows.Forms.KeyEventArgs)
    Public Event AutomationButton_Clicked(ByVal Sender As GFTrackEditSettingsCtrl)

    Private wEditMode As EditModeENUM
    Private WithEvents btnEditMode As New GFButton("Auto", "Edit mode: what the mouse may change on this track")
    Private WithEvents btnAutomation As New GFButton("Automation", "Set up this channel's automation")
    Private SizeButtons(3) As GFButton

    Public Sub New()
        MyBase.New()
        Name = "TrackEditSettings"
        ' Layout: the mode button across the top, the size buttons at y 20 and the automation
        ' button at y 36.
        btnEditMode.Rect = New Rectangle(2, 2, 62, 16)
        btnAutomation.Rect = New Rectangle(2, 36, 62, 14)
        btnAutomation.Font = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim Captions() As String = {"S", "M", "L", "H"}
        Dim Tips() As String = {"Small track", "Medium track", "Large track", "Huge track"}
        For i As Integer = 0 To 3
            SizeButtons(i) = New GFButton(Captions(i), Tips(i))
            SizeButtons(i).Rect = New Rectangle(2 + i * 16, 20, 14, 14)
            ' Copying i into a variable declared inside the loop gives each lambda its own size
            ' value to raise.
            Dim Size As NewSizeEnum = CType(i, NewSizeEnum)
            AddHandler SizeButtons(i).Click, Sub(Button As System.Windows.Forms.KeyEventArgs) RaiseEvent ChangeViewSize(Me, Size)
        Next
    End Sub

    Public ReadOnly Property Width() As Integer
        Get
            Return DPI.ScaleX(WidthDPI96)
        End Get
    End Property

    ''' <summary>
    ''' Shows a mode without raising ChangeEditMode, e.g. the mode a channel was loaded with.
    ''' </summary>
    Public Sub SetEditMode(ByVal Mode As EditModeENUM)
        ' The button shows the enum name, so it reads Auto, Events, All or Locked, and Locked
        ' turns it red.
        wEditMode = Mode
        btnEditMode.Text = Mode.ToString
        If Mode = EditModeENUM.Locked Then btnEditMode.SetColor(GFButton.GFButtonColor.Red) Else btnEditMode.SetColor(GFButton.GFButtonColor.Default)
        btnEditMode.Redraw()
    End Sub

    ''' <summary>
    ''' The children are attached here rather than in the constructor.
    ''' </summary>
    Protected Overrides Sub Created()
        AddControl(btnEditMode, False)
        For Each btn As GFButton In SizeButtons
            AddControl(btn, False)
        Next
        AddControl(btnAutomation, False)
    End Sub

    Private Sub btnEditMode_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnEditMode.Click
        ' Auto, Events, All, Locked and round again.
        SetEditMode(CType((wEditMode + 1) Mod 4, EditModeENUM))
        ' The event is raised after SetEditMode, so handlers already see the new mode.
        RaiseEvent ChangeEditMode(Me, wEditMode)
    End Sub

    Private Sub btnAutomation_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnAutomation.Click
        RaiseEvent AutomationButton_Clicked(Me)
    End Sub

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
        ' Only the button information is passed on; the click coordinates are dropped.
        RaiseEvent Clicked(Me, Button)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        e.Graphics.FillRectangle(If(Selected, Brushes.LightSteelBlue, Brushes.Gainsboro), Rect)
        e.Graphics.DrawRectangle(Pens.DimGray, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
        Return False
    End Function

    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        If Not KeepPosition Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If
        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)
        ' The strip is scaled first, then each child button with its position, so the buttons stay
        ' laid out inside the strip.
        For Each ctrl In GetChildControls()
            ctrl.addControl_ScaleByDPI(False)
        Next
    End Sub
End Class
