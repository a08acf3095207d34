' Draws and drives one mixer channel strip bound to the iAudioChannel in AudioChannel: a colored
' title bar with the name and mute, solo, record and monitor buttons, an optional input/output
' row, a signal settings panel, an inserts and aux area, and a VU meter down the right edge.
' Created builds the child controls in a fixed order, and ResizeVertical later shows or hides the
' lower panels to fit the height. User actions save an undo state where needed and write to
' AudioChannel, while the channel's events (UpdateProperties, UpdateAllAux, UpdateAllInserts and
' others) flow back and refresh the controls. CancelUpdateProperties mutes that echo while the
' volume or pan control is itself setting the value. Left clicks on most areas are routed into
' lblName_MouseUp, so selection and double-click detection share one per-instance click state.
Imports System.Drawing.Drawing2D
Imports GUIControls.iAudioChannelDefinitions

Partial Public Class AudioChannelController
    Inherits GFControlClass

    Protected Shared AutomatedBrush As New SolidBrush(Color.FromArgb(100, Color.DarkBlue))

    ''' <summary>
    ''' Public so a host can swap the light-theme brushes; Redraw assigns them to the panels and,
    ''' cast to SolidBrush, to the pan and volume controls, so replacements for
    ''' LightColor_Background must be SolidBrush instances.
    ''' </summary>
    Public LightColor_Background As Brush = Brushes.GhostWhite
    Public LightColor_BackgroundDark As Brush = Brushes.Gainsboro
    ''' <summary>
    ''' Only shared light-theme brush that is created here; the others are system brushes.
    ''' </summary>
    Public LightColor_SelectedBackground As Brush = New SolidBrush(Color.FromArgb(255, 205, 213, 233))
    Public LightColor_SelectedBackgroundDark As Brush = Brushes.LightSlateGray


    ''' <summary>
    ''' Every handler and paint path reads this channel without a Nothing check, so it must be set
    ''' before Created runs.
    ''' </summary>
    Public WithEvents AudioChannel As iAudioChannel
    Private WithEvents VUMeter As New GFVUMeter
    Private WithEvents SignalSettingsContainer As New GFPanel
    Private WithEvents InsertsAuxContainer As New GFPanel
    Private WithEvents InOutSettingsContainer As New GFPanel
    Private WithEvents btnTrim As GFButton
    Private WithEvents btnPhase As GFButton
    Private WithEvents btnPan As GFButton
    Private WithEvents btnAutoMode As GFButton
    Private WithEvents VolumeBar As GFHVolumeBar
    ''' <summary>
    ''' Trim fader popped up over the container while the trim button is dragged; its Name is what
    ''' btnTrim_MouseDown searches for to remove stale copies.
    ''' </summary>
    Private WithEvents VFader As New GFVerticalFader
    Private WithEvents PanControl As GFPanControl
    Private WithEvents InsertPanel As New GFInsertPanel
    Private WithEvents btnMute As GFButton
    Private WithEvents btnSolo As GFButton
    Private WithEvents btnRec As GFButton
    Private WithEvents btnMonitor As GFButton
    Private WithEvents lblName As GFLabel
    Private WithEvents lblNumber As GFLabel
    Private WithEvents lblIn As New GFLabel
    Private WithEvents lblOut As New GFLabel
    Private WithEvents lblTrim As GFLabel
    Private WithEvents lblVol As GFLabel
    Private WithEvents lblEffects As GFLabel
    Private WithEvents btnIn As GFButton
    Private WithEvents btnOut As GFButton

    ''' <summary>
    ''' Holds clones of the channel's aux data, sorted and renumbered by AudioChannel_UpdateAllAux;
    ''' the aux panels edit these copies, not the host's objects.
    ''' </summary>
    Private AuxList As New List(Of AuxDataClass)

    ''' <summary>
    ''' Strip width in pixels at 96 DPI; the Width property and Created pass it through DpiX.
    ''' </summary>
    Public Const WidthDPI96 As Integer = 260
    Private Const PanelsWidth As Integer = 214
    Private Const InsertCtrlHeight As Integer = 100
    ''' <summary>
    ''' Twice the insert panel height, giving 200.
    ''' </summary>
    Private Const InsertAuxPanelHeight As Integer = InsertCtrlHeight * 2

    ''' <summary>
    ''' Kept in absolute container coordinates (Create_TopToolbar offsets it by Rect.X and Rect.Y),
    ''' so it must be moved whenever the control moves; see Handler_OffsetRectangle.
    ''' </summary>
    Private TitleBarRect As Rectangle
    Private TitleColorBrush As SolidBrush
    Private BackColorBrush As SolidBrush
    ''' <summary>
    ''' Placeholder until Created calls utilInitSelectedBrush, which disposes it and installs the
    ''' gradient brush.
    ''' </summary>
    Private SelectTitleBarBrush As Brush = New SolidBrush(Color.FromArgb(100, Color.White))
    ''' <summary>
    ''' Starts at -1 so the first CreateColorsBrush call always builds the brushes, as long as no
    ''' channel uses -1 as its title color index.
    ''' </summary>
    Private PrevColor As Integer = -1
    ''' <summary>
    ''' Set only around the Volume and Pan setters so the UpdateProperties event they may raise does
    ''' not rewrite the control that is being dragged.
    ''' </summary>
    Private CancelUpdateProperties As Boolean

    Public ReadOnly Property Width() As Integer
        Get
            ' With ManageDPI off this is exactly 260.
            Return DpiX(WidthDPI96) '255
        End Get
    End Property
    Public ReadOnly Property HeightSmall As Integer
        Get
            ' Title bar plus half the in/out row plus 14 scaled pixels; with a 24-pixel title bar
            ' and a 24-pixel in/out row at an unchanged scale that is 24 + 12 + 14 = 50.
            Return CInt(TitleBarRect.Height + (InOutSettingsContainer.Rect.Height / 2) + DpiY(14))
        End Get
    End Property
    Public ReadOnly Property HeightMedium As Integer
        Get
            Return CInt(TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(2))
        End Get
    End Property
    Public ReadOnly Property HeightLarge As Integer
        Get
            ' InsertCtrlHeight * 3 \ 2 uses integer division, so the extra insert space is 150
            ' before scaling; HeightHuge adds 300 instead.
            Return CInt(TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(8) + DpiY(InsertCtrlHeight * 3 \ 2))
        End Get
    End Property
    Public ReadOnly Property HeightHuge As Integer
        Get
            Return CInt(TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(8) + DpiY(InsertCtrlHeight * 3))
        End Get
    End Property
    ''' <summary>
    ''' Chooses which lower panels are visible from the current height and ShowInOutSettings,
    ''' stacking each visible panel one pixel below the previous one; it only moves tops and never
    ''' changes the signal panel's height.
    ''' </summary>
    Public Sub ResizeVertical()
        ' Heights of 20 or less are ignored so a collapsed strip does not shrink the meter.
        If Me.Rect.Height > 20 Then VUMeter.Rect.Height = Me.Rect.Height

        Dim prevTop As Integer = Me.TitleBarRect.Bottom + 1
        ' First case: at least 10 scaled pixels more than title, in/out and signal panels
        ' together, so the inserts/aux area is shown and stretched to the bottom of the strip.
        If Me.Rect.Height > TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(10) Then
            'all
            If Settings.ShowInOutSettings = True Then
                InOutSettingsContainer.SetRectangleTop(Me.TitleBarRect.Bottom + 1)
                InOutSettingsContainer.Visible = True
                prevTop = InOutSettingsContainer.Rect.Bottom + 1
            Else
                InOutSettingsContainer.Visible = False
            End If
            SignalSettingsContainer.SetRectangleTop(prevTop)
            InsertsAuxContainer.SetRectangleTop(SignalSettingsContainer.Rect.Bottom + 1)
            ' Fills whatever height is left below the signal panel; Rect.Top is subtracted because
            ' the container's top is absolute.
            InsertsAuxContainer.Rect.Height = Me.Rect.Height - (InsertsAuxContainer.Rect.Top - Me.Rect.Top)
            InsertsAuxContainer.Visible = True
        ElseIf (Me.Rect.Height < TitleBarRect.Height + SignalSettingsContainer.Rect.Height + InOutSettingsContainer.Rect.Height) OrElse (Settings.ShowInOutSettings = False) Then
            SignalSettingsContainer.SetRectangleTop(Me.TitleBarRect.Bottom + 1)
            InsertsAuxContainer.Visible = False
            InOutSettingsContainer.Visible = False
        Else
            If Settings.ShowInOutSettings = True Then
                InOutSettingsContainer.SetRectangleTop(Me.TitleBarRect.Bottom + 1)
                InOutSettingsContainer.Visible = True
                prevTop = InOutSettingsContainer.Rect.Bottom + 1
            Else
                InOutSettingsContainer.Visible = False
            End If
            SignalSettingsContainer.SetRectangleTop(prevTop)
            InsertsAuxContainer.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' TitleBarRect is absolute, so it is shifted with the control and the gradient brush, which is
    ''' bound to that rectangle, is rebuilt at the new position.
    ''' </summary>
    Public Overrides Sub Handler_OffsetRectangle(ByVal addX As Integer, ByVal addY As Integer)
        Me.TitleBarRect.Offset(addX, addY)
        Me.utilInitSelectedBrush()
    End Sub

    ''' <summary>
    ''' Reapplies light-theme colors that depend on selection and invalidates the whole strip; in
    ''' dark mode only the invalidation happens.
    ''' </summary>
    Public Overrides Sub Redraw()
        ' FindContainer is dereferenced without a check, so the control must already sit in a
        ' container.
        Dim con As GFControlContainer = FindContainer()
        Dim udpateR As Rectangle = Me.Rect

        If Settings.LightColors Then
            'initialize colors
            Me.SignalSettingsContainer.BackBrush = Me.LightColor_Background
            Me.InsertsAuxContainer.BackBrush = Me.LightColor_Background
            Me.InOutSettingsContainer.BackBrush = Me.LightColor_Background
            ' A selected strip gives the pan and volume controls their default colors and tints
            ' all three panels with the selected background.
            If AudioChannel.Selected Then
                Me.PanControl.SetDefaultColors()
                Me.VolumeBar.SetDefaultColors()
                Me.SignalSettingsContainer.BackBrush = Me.LightColor_SelectedBackground
                Me.InsertsAuxContainer.BackBrush = Me.LightColor_SelectedBackground
                Me.InOutSettingsContainer.BackBrush = Me.LightColor_SelectedBackground
            Else
                Me.PanControl.BackBrush = CType(Me.LightColor_Background, SolidBrush)
                Me.PanControl.ValueBarColor = Color.Green
                Me.PanControl.TextColorBrush = Brushes.Black
                ' Cloned because the shared Pens.SlateGray instance cannot be modified, and the
                ' next line rescales the pen's width.
                Me.PanControl.BorderPen = CType(Pens.SlateGray.Clone, Pen)
                Me.PanControl.ScaleBorderPen_by_DPI()

                Me.VolumeBar.SetBarGradientColors(Color.SlateGray, Color.LightGray)
                Me.VolumeBar.BackBrush = CType(Me.LightColor_Background, SolidBrush)
            End If

        End If

        con.Invalidate(udpateR)
    End Sub

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

    ''' <summary>
    ''' Only title bar releases are handled here; lblName_MouseUp then decides by button.
    ''' </summary>
    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If TitleBarRect.Contains(e.X, e.Y) Then
            lblName_MouseUp(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Handles selection and double-click for the whole strip; the Static locals persist per
    ''' instance across calls, whichever control routed the click.
    ''' </summary>
    Private Sub lblName_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblName.MouseUp
        Static LastClickTime As Integer = 0
        Static LastClickX As Integer = 0
        Static LastClickY As Integer = 0

        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' A second left click counts as a double-click when it comes within the system
            ' double-click time and inside a DoubleClickSize box centered on the last click; for a
            ' 4x4 size and a last click at (100, 10) the box spans X 98 to 101 and Y 8 to 11.
            If SystemInformation.DoubleClickTime > Environment.TickCount - LastClickTime Then
                Dim ClickArea As Rectangle
                Dim DblClickSize As Size = SystemInformation.DoubleClickSize
                ClickArea = New Rectangle(CInt(LastClickX - DblClickSize.Width / 2), CInt(LastClickY - DblClickSize.Height / 2), DblClickSize.Width, DblClickSize.Height)
                If ClickArea.Contains(e.X, e.Y) Then
                    AudioChannel.TitleBarDoubleClick()
                    ' Resetting the time makes the next click start a new pair instead of forming
                    ' a second double-click with this one.
                    LastClickTime = 0
                    Exit Sub
                End If
            End If

            ' Ctrl toggles this strip, Shift adds it to the selection, and a plain click clears
            ' every other selection before selecting it.
            If UtilFunctions.IsCtrlKeyPressed() Then
                AudioChannel.Selected = Not AudioChannel.Selected
            ElseIf UtilFunctions.IsShiftKeyPressed() Then
                AudioChannel.Selected = True
            Else
                AudioChannel.ClearChannelSelection()
                AudioChannel.Selected = True
            End If
            ' Stored only for single clicks, so the next click is measured against this one.
            LastClickX = e.X
            LastClickY = e.Y
            LastClickTime = Environment.TickCount
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            AudioChannel.TitleBarRightClick()
        End If
    End Sub

    ''' <summary>
    ''' Paints the background, title bar and selection overlay; the children are painted elsewhere.
    ''' The clip is reset first so the background can be filled, then restricted to the strip's
    ''' rectangle before returning True.
    ''' </summary>
    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics

        g.ResetClip()
        ' Rebuilds the title and background brushes only when the channel's color index has
        ' changed since the last paint.
        Me.CreateColorsBrush()

        ' Light theme uses fixed dark brushes chosen by selection; otherwise the background is the
        ' title color darkened.
        If Settings.LightColors Then
            If AudioChannel.Selected Then
                g.FillRectangle(Me.LightColor_SelectedBackgroundDark, Me.Rect)
            Else
                g.FillRectangle(Me.LightColor_BackgroundDark, Me.Rect)
            End If
        Else
            g.FillRectangle(BackColorBrush, Me.Rect)
        End If
        g.FillRectangle(TitleColorBrush, TitleBarRect)

        Dim titleBarRectSelect As Rectangle = TitleBarRect
        ' When selected, the white overlay stops at the mute button's left edge instead of
        ' covering the whole title bar.
        If AudioChannel.Selected Then titleBarRectSelect.Width = btnMute.Rect.Left - titleBarRectSelect.Left


        g.FillRectangle(SelectTitleBarBrush, titleBarRectSelect)
        g.DrawRectangle(System.Drawing.Pens.DimGray, Me.Rect)

        e.Graphics.SetClip(Me.Rect)
        g = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Disposes the old brushes before replacing them; the background brush is the title color with
    ''' 50 subtracted from each of red, green and blue through ColorsUtil.AddRGB.
    ''' </summary>
    Private Sub CreateColorsBrush()
        If AudioChannel.TitleColorIndex <> PrevColor Then
            If Me.TitleColorBrush IsNot Nothing Then Me.TitleColorBrush.Dispose()
            If Me.BackColorBrush IsNot Nothing Then Me.BackColorBrush.Dispose()
            Me.TitleColorBrush = New SolidBrush(GFColor.GetColorObj(AudioChannel.TitleColorIndex).Color2)
            Me.BackColorBrush = New SolidBrush(GUIControls.ColorsUtil.AddRGB(Me.TitleColorBrush.Color, -50, -50, -50))
            Me.PrevColor = AudioChannel.TitleColorIndex
        End If
    End Sub

    ''' <summary>
    ''' Builds the strip once. Order matters: the VU meter must be placed before Create_TopToolbar
    ''' lays the buttons out from its X, the toolbar sets TitleBarRect before the in/out row uses
    ''' its Bottom, the signal panel must exist before the inserts/aux area is placed under it, and
    ''' the aux and insert lists are filled only after their container exists.
    ''' </summary>
    Protected Overrides Sub Created()

        Me.Rect.Width = DpiX(WidthDPI96)

        With Me.VUMeter
            ' Right-aligned with one pixel to spare, in unscaled pixels; ScaleByDPI later
            ' re-anchors it to the scaled right edge.
            .Rect.X = Me.Rect.Width - 47
            .Rect.Y = 1
            .Rect.Height = Me.Rect.Height - 2
            .Rect.Width = 46
        End With

        With Me.VFader
            .Rect.X = 0
            .Rect.Y = 0
            .Rect.Width = 50
            .Rect.Height = 160
        End With

        ' Hidden until a left press on the trim button pops it up.
        Me.VFader.Visible = False
        Me.VFader.Name = "AudioChannelController_TrimFader"

        Create_TopToolbar()
        Create_InOutContainer()
        Create_SignalSettingsContainer()
        Create_InsertsAuxContainer()


        Me.AddControl(VUMeter, True)

        Me.AudioChannel_UpdateAllAux()
        Me.AudioChannel_UpdateAllInserts()

        utilInitSelectedBrush()
    End Sub

    ''' <summary>
    ''' The input label and button are added only when the channel shows input, while the output
    ''' pair is always added; the container itself joins the strip only when ShowInOutSettings is
    ''' on, though ResizeVertical can still toggle its Visible flag.
    ''' </summary>
    Private Sub Create_InOutContainer()
        'InOutSettingsContainer
        With Me.InOutSettingsContainer
            .Rect.Width = PanelsWidth
            .Rect.Height = 24
            ' Relative to the strip's top, since TitleBarRect is already absolute.
            .Rect.Y = Me.TitleBarRect.Bottom - Me.Rect.Top
            .Rect.X = 1
            If Settings.ShowInOutSettings = True Then Me.AddControl(Me.InOutSettingsContainer, True)
            If Settings.LightColors Then Me.InOutSettingsContainer.BackBrush = Me.LightColor_Background
        End With

        Me.btnIn = New GFButton
        Me.btnOut = New GFButton
        Me.btnIn.TextAlignment = GFButton.Alignment.RightIfDoesntFit
        Me.btnOut.TextAlignment = GFButton.Alignment.RightIfDoesntFit

        ' One font object is shared by both labels.
        Dim font As New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel)
        Me.lblIn.Font = font
        Me.lblOut.Font = font
        Me.lblIn.Text = "In"
        Me.lblOut.Text = "Out"

        With Me.lblIn
            .Rect.X = 2
            .Rect.Y = 4
            .Rect.Height = 18
            .Rect.Width = 20
        End With
        With Me.lblOut
            .Rect.X = 204 - 100
            .Rect.Y = 4
            .Rect.Height = 18
            .Rect.Width = 24
        End With

        If AudioChannel.ShowInput Then InOutSettingsContainer.AddControl(Me.lblIn, False)
        InOutSettingsContainer.AddControl(Me.lblOut, False)

        With Me.btnIn
            .Rect.X = 20
            .Rect.Y = 2
            .Rect.Height = 18
            .Rect.Width = 80
        End With
        Me.btnIn.Text = "Input 1"
        Me.btnIn.BackColor1 = System.Drawing.Color.LightSteelBlue
        Me.btnIn.BackColor2 = System.Drawing.Color.LightSlateGray

        With Me.btnOut
            .Rect.X = 130
            .Rect.Y = 2
            .Rect.Height = 18
            .Rect.Width = 80
        End With
        Me.btnOut.Text = "Output 1"
        Me.btnOut.BackColor1 = System.Drawing.Color.LightSteelBlue
        Me.btnOut.BackColor2 = System.Drawing.Color.LightSlateGray

        If AudioChannel.ShowInput Then InOutSettingsContainer.AddControl(Me.btnIn, False)
        InOutSettingsContainer.AddControl(Me.btnOut, False)

    End Sub

    ''' <summary>
    ''' Lays the title bar buttons out right to left from the VU meter with 2-pixel gaps and an
    ''' 8-pixel gap between solo and record. With the meter at X 213, monitor lands at 191, record
    ''' at 169, solo at 141 and mute at 119, leaving the name label 117 pixels wide.
    ''' </summary>
    Private Sub Create_TopToolbar()

        Me.btnMute = New GFButton
        Me.btnSolo = New GFButton
        Me.btnRec = New GFButton
        Me.btnMonitor = New GFButton
        Me.lblName = New GFLabel
        Me.lblNumber = New GFLabel

        Me.TitleBarRect.Width = Me.Rect.Width
        Me.TitleBarRect.Height = 24

        Dim font As New Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel)
        ' Rectangle is a structure, so each button receives its own copy of this template before
        ' its X is changed.
        Dim OB As New Rectangle(0, 2, 20, 20)
        Me.btnMonitor.Rect = OB
        Me.btnMonitor.Rect.X = Me.VUMeter.Rect.X - OB.Width - 2
        Me.btnMonitor.Text = "L"
        Me.btnMonitor.ToolTip = "Listen to/Monitor Input"
        Me.btnMonitor.Font = font

        Me.btnRec.Rect = OB
        Me.btnRec.Rect.X = Me.btnMonitor.Rect.X - OB.Width - 2
        Me.btnRec.Text = "R"
        Me.btnRec.ToolTip = "Set this channel for recording"
        Me.btnRec.Font = font

        Me.btnSolo.Rect = OB
        Me.btnSolo.Rect.X = Me.btnRec.Rect.X - OB.Width - 8
        Me.btnSolo.Text = "S"
        Me.btnSolo.ToolTip = "Solo channel"
        Me.btnSolo.Font = font

        Me.btnMute.Rect = OB
        Me.btnMute.Rect.X = Me.btnSolo.Rect.X - OB.Width - 2
        Me.btnMute.Text = "M"
        Me.btnMute.ToolTip = "Mute channel"
        Me.btnMute.Font = font

        Me.lblName.Font = font
        With Me.lblName
            .Rect.X = 2
            .Rect.Y = 2
            .Rect.Height = Me.TitleBarRect.Height - .Rect.Y
            .Rect.Width = Me.btnMute.Rect.X - .Rect.X
        End With
        Me.lblName.Text = AudioChannel.ChannelName
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        Me.AddControl(Me.lblName, True)


        ' Record and monitor are hidden rather than left out, so the layout and later rescaling
        ' treat them the same either way.
        If AudioChannel.ShowRecordButton = False Then
            Me.btnRec.Visible = False
            Me.btnMonitor.Visible = False
        End If

        Me.AddControl(Me.btnRec, True)
        Me.AddControl(Me.btnMonitor, True)
        Me.AddControl(Me.btnSolo, True)
        Me.AddControl(Me.btnMute, True)


        ' Turns the rectangle into absolute coordinates; the other rectangles here stay relative
        ' to the strip.
        TitleBarRect.Offset(Rect.X, Rect.Y)
    End Sub


    ''' <summary>
    ''' Places the inserts/aux area right under the signal panel. With ManageDPI on, the signal
    ''' panel's bottom is unscaled through DPI.UnScaleY and the width is fixed at 213; otherwise the
    ''' signal panel's width is used.
    ''' </summary>
    Private Sub Create_InsertsAuxContainer()
        If Me.ManageDPI Then
            With Me.InsertsAuxContainer
                .Rect.X = 1
                .Rect.Y = DPI.UnScaleY(Me.SignalSettingsContainer.Rect.Bottom) - Me.Rect.Top
                .Rect.Height = Me.Rect.Height - .Rect.Y
                .Rect.Width = 213
            End With
        Else
            With Me.InsertsAuxContainer
                .Rect.X = 1
                .Rect.Y = Me.SignalSettingsContainer.Rect.Bottom - Me.Rect.Top
                .Rect.Height = Me.Rect.Height - .Rect.Y
                .Rect.Width = SignalSettingsContainer.Rect.Width
            End With
        End If
        Me.InsertsAuxContainer.ShowBorder = False
        Me.InsertsAuxContainer.BorderPen = Pens.Gray

        If Settings.LightColors Then Me.InsertsAuxContainer.BackBrush = Me.LightColor_Background

        Me.AddControl(InsertsAuxContainer, True)

        With Me.InsertPanel
            ' Sits right under the effects label, which is 16 pixels tall at Y 0.
            .Rect.X = 108
            .Rect.Y = 16
            .Rect.Height = InsertCtrlHeight '100
            .Rect.Width = InsertCtrlHeight '100
        End With
        Me.InsertsAuxContainer.AddControl(Me.InsertPanel, False)

        Me.lblEffects = New GFLabel
        With Me.lblEffects
            .Rect.X = 106
            .Rect.Y = 0
            .Rect.Height = 16
            .Rect.Width = 50
        End With
        Me.lblEffects.Text = Settings.InsertPluralCaption

        Me.InsertsAuxContainer.AddControl(Me.lblEffects, False)

    End Sub

    ''' <summary>
    ''' The gradient is tied to TitleBarRect's position and size when created, so this must run
    ''' again whenever that rectangle moves or is rescaled. Alpha fades from 230 at the top to 180
    ''' at the bottom.
    ''' </summary>
    Private Sub utilInitSelectedBrush()

        Dim Area As Rectangle = Me.TitleBarRect
        If Me.SelectTitleBarBrush IsNot Nothing Then Me.SelectTitleBarBrush.Dispose()
        Me.SelectTitleBarBrush = New LinearGradientBrush(Area, _
        Color.FromArgb(230, Color.White), _
    Color.FromArgb(180, Color.White), _
        System.Drawing.Drawing2D.LinearGradientMode.Vertical)
    End Sub

    ''' <summary>
    ''' Rescales the title bar height, re-anchors the VU meter to the right edge and repeats the
    ''' right-to-left button layout with scaled gaps; every step uses btnMonitor's width, so all
    ''' four buttons are assumed equally wide. Tops are absolute, hence the added Rect.Y.
    ''' </summary>
    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        Me.TitleBarRect.Height = Me.DpiY(Me.TitleBarRect.Height)

        With Me.VUMeter
            .Rect.X = Me.Rect.Right - .Rect.Width
            .Rect.Height = Me.Rect.Height - 1
        End With

        Me.btnMonitor.SetRectangleLeft(Me.VUMeter.Rect.X - Me.btnMonitor.Rect.Width - Me.DpiX(2))
        Me.btnRec.SetRectangleLeft(Me.btnMonitor.Rect.X - Me.btnMonitor.Rect.Width - Me.DpiX(2))
        Me.btnSolo.SetRectangleLeft(Me.btnRec.Rect.X - Me.btnMonitor.Rect.Width - Me.DpiX(8))
        Me.btnMute.SetRectangleLeft(Me.btnSolo.Rect.X - Me.btnMonitor.Rect.Width - Me.DpiX(2))

        Me.btnMonitor.SetRectangleTop(Me.DpiY(2) + Me.Rect.Y)
        Me.btnRec.SetRectangleTop(Me.DpiY(2) + Me.Rect.Y)
        Me.btnSolo.SetRectangleTop(Me.DpiY(2) + Me.Rect.Y)
        Me.btnMute.SetRectangleTop(Me.DpiY(2) + Me.Rect.Y)

        Me.utilInitSelectedBrush()
    End Sub

    ''' <summary>
    ''' A right press resets trim to 0 with an undo step; any other press pops up the shared trim
    ''' fader at the pointer and hands it the press so the drag starts at once.
    ''' </summary>
    Private Sub btnTrim_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnTrim.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Me.AudioChannel.SaveUndoState("Trim change", UndoStateTypeENUM.SignalSettings, 3, 0, False)
            Me.AudioChannel.Trim = 0
            Me.AudioChannel_UpdateProperties()
        Else
            Dim FoundFader As Boolean
            Dim CollectionsToRemove As List(Of GFVerticalFader)

            Dim con As GFControlContainer = Me.FindContainer
            If con IsNot Nothing Then

                CollectionsToRemove = New List(Of GFVerticalFader)

                'initialize trim control
                For Each O As GFControlClass In con.ChildControls
                    If TypeOf (O) Is GFVerticalFader AndAlso O.Name = "AudioChannelController_TrimFader" Then
                        CollectionsToRemove.Add(CType(O, GFVerticalFader))
                        FoundFader = True
                    End If
                Next

                For Each GF As GFVerticalFader In CollectionsToRemove
                    con.RemoveControl(GF)
                Next

                con.AddControl(Me.VFader)
                Me.VFader.SetTrimMode()
                Me.VFader.Value = Me.AudioChannel.Trim
                ' Centers the fader knob under the pointer.
                Me.VFader.Rect.X = CInt(e.X - Me.VFader.FaderCenterX)
                Me.VFader.Rect.Y = CInt(e.Y - Me.VFader.FaderCenterY)
                Me.VFader.zOrder = 100
                Me.VFader.Tag = Me.btnTrim
                Me.VFader.Visible = True
                ' If an old fader was removed, the whole container is refreshed to erase it;
                ' otherwise redrawing the new fader is enough.
                If FoundFader Then con.Refresh() Else Me.VFader.Redraw()
                Me.VFader.Handler_MouseDown(Me, e)
            End If
        End If
    End Sub

    Public Sub New()
        Me.Name = "AudioChannelController"
        Me.ManageDPI = True
    End Sub


    ''' <summary>
    ''' Takes the fader out once the drag ends and repaints the strip's full column, from the
    ''' container's top down to its height, so no trace of the overlay remains.
    ''' </summary>
    Private Sub VFader_SelectionFinished() Handles VFader.SelectionFinished
        FindContainer().RemoveControl(Me.VFader)
        Me.VFader.Visible = False
        Me.AudioChannel_UpdateProperties()

        Dim con As GFControlContainer = FindContainer()
        Dim r As New Rectangle(Me.Rect.X, 0, Me.Rect.Width, con.Height)
        con.Invalidate(r)

    End Sub

    ''' <summary>
    ''' An undo state is saved on every value change during the drag. CancelUpdateProperties is not
    ''' set here, so if the Trim setter raises UpdateProperties, the trim button text is refreshed
    ''' while dragging.
    ''' </summary>
    Private Sub VFader_ValueChanged(ByVal NewValue As Double) Handles VFader.ValueChanged
        Me.AudioChannel.SaveUndoState("Trim change", UndoStateTypeENUM.SignalSettings, 3, 0, False)
        Me.AudioChannel.Trim = NewValue
    End Sub

    ''' <summary>
    ''' With ManageDPI off, values pass through unchanged.
    ''' </summary>
    Private Function DpiY(ByVal value As Integer) As Integer
        If Me.ManageDPI Then Return DPI.ScaleY(value) Else Return value
    End Function
    Private Function DpiX(ByVal value As Integer) As Integer
        If Me.ManageDPI Then Return DPI.ScaleX(value) Else Return value
    End Function

    Private Sub AudioChannel_Resize() Handles AudioChannel.Resize
        Me.ResizeVertical()
    End Sub




    ''' <summary>
    ''' Rebuilds every aux panel from the channel's current data. Handlers are detached from the old
    ''' panels before they are removed, the host's entries are cloned and sorted, and each is
    ''' renumbered by its sorted index.
    ''' </summary>
    Private Sub AudioChannel_UpdateAllAux() Handles AudioChannel.UpdateAllAux

        Dim AuxPanl As GFAuxPanel

        Dim Ob As List(Of GFControlClass) = Me.InsertsAuxContainer.GetChildControls
        For Each obj As GFControlClass In Ob
            If TypeOf obj Is GFAuxPanel Then AuxPanl = CType(obj, GFAuxPanel) : RemoveHandler AuxPanl.SettingsChanged, AddressOf Me.AuxPanel_SettingsChanged
        Next


        Me.ClearAuxiliars()
        AuxList.Clear()
        For i As Integer = 0 To AudioChannel.TotalAux - 1
            ' Cloned so panel edits reach the host only through ChangeAuxSettings in
            ' AuxPanel_SettingsChanged.
            Me.AuxList.Add(CType(Me.AudioChannel.AuxData(i).Clone(), AuxDataClass))
        Next
        Me.AuxList.Sort()

        For x As Integer = 0 To AuxList.Count - 1

            AuxPanl = New GFAuxPanel
            Me.AuxList(x).AuxNumber = x
            ' ClearAuxiliars finds the panels by this Name.
            AuxPanl.Name = "AuxPanel"
            AuxPanl.Rect.X = 2
            ' Stacks panels with a 4-pixel gap above each; for 30-pixel panels the tops are 4, 38
            ' and 72.
            AuxPanl.Rect.Y = (AuxPanl.Rect.Height * x) + ((x + 1) * 4)
            AuxPanl.AuxData = Me.AuxList(x)

            AddHandler AuxPanl.SettingsChanged, AddressOf Me.AuxPanel_SettingsChanged
            InsertsAuxContainer.AddControl(AuxPanl, False)
            AuxPanl.Update()
        Next
        Me.InsertsAuxContainer.Redraw()
    End Sub

    ''' <summary>
    ''' Refreshes only the first panel whose aux ID equals the given one; an unknown ID changes
    ''' nothing.
    ''' </summary>
    Private Sub AudioChannel_UpdateAux(ByVal Sender As Object, ByVal ID As Object) Handles AudioChannel.UpdateAux

        Dim pn As GFAuxPanel
        Dim Ob As List(Of GFControlClass) = Me.InsertsAuxContainer.GetChildControls

        For Each obj As GFControlClass In Ob
            If TypeOf obj Is GFAuxPanel Then
                pn = CType(obj, GFAuxPanel)
                If pn.AuxData.ID = ID Then Call pn.Update() : Exit Sub
            End If
        Next

    End Sub
    ''' <summary>
    ''' After each removal the scan restarts from the first child instead of continuing the current
    ''' enumeration, and it ends once a full pass finds no control named AuxPanel.
    ''' </summary>
    Private Sub ClearAuxiliars()
Jump:
        Dim Ob As List(Of GFControlClass) = Me.InsertsAuxContainer.GetChildControls
        For Each obj As GFControlClass In Ob
            If obj.Name = "AuxPanel" Then Me.InsertsAuxContainer.RemoveControl(obj) : GoTo Jump
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the insert list in sorted order from the channel's data, then sizes the panel.
    ''' </summary>
    Private Sub AudioChannel_UpdateAllInserts() Handles AudioChannel.UpdateAllInserts

        Me.InsertPanel.InsertList.Clear()

        Dim modList As List(Of InsertDataClass) = New List(Of InsertDataClass)

        For x As Integer = 0 To Me.AudioChannel.TotalInserts - 1
            modList.Add(Me.AudioChannel.InsertData(x))
        Next

        modList.Sort()

        For Each ID As InsertDataClass In modList
            Me.InsertPanel.InsertList.Add(New GFInsertPanel.InsertObj(ID.Name, ID.ID, ID.Bypass))
        Next


        ' The panel grows to one row per insert plus one spare row once that exceeds the 100-pixel
        ' default; with 20-pixel rows, 5 inserts give 120 and 3 inserts fall back to the scaled
        ' default height.
        If ((modList.Count + 1) * Me.InsertPanel.InsertTotalHeight) > Me.InsertCtrlHeight Then
            Me.InsertPanel.Rect.Height = (modList.Count + 1) * Me.InsertPanel.InsertTotalHeight
            Me.InsertPanel.Resize()
        Else
            Me.InsertPanel.Rect.Height = Me.DpiY(InsertCtrlHeight)
            Me.InsertPanel.Resize()
        End If

        ' The insert panel's parent is the inserts/aux container, so the whole area is repainted.
        CType(Me.InsertPanel.ParentControl, GFControlClass).Redraw()
    End Sub

    ''' <summary>
    ''' Any single insert change rebuilds the whole list.
    ''' </summary>
    Private Sub AudioChannel_UpdateInsert(ByVal Sender As Object, ByVal ID As Object) Handles AudioChannel.UpdateInsert
        Me.AudioChannel_UpdateAllInserts()
    End Sub

    ''' <summary>
    ''' Pushes the channel's state into the title bar, in/out and signal controls, then invalidates
    ''' from the title bar's top down to the signal panel's bottom. Skipped while a volume or pan
    ''' change made here is in progress.
    ''' </summary>
    Private Sub AudioChannel_UpdateProperties() Handles AudioChannel.UpdateProperties
        If Me.CancelUpdateProperties Then Exit Sub

        Dim ChannelTotalArea As Rectangle

        With Me.AudioChannel

            Select Case .AutomationMode
                Case AutomationMode_Enum.Both : Me.btnAutoMode.Text = "Both"
                Case AutomationMode_Enum.Read : Me.btnAutoMode.Text = "Read"
                Case AutomationMode_Enum.Write : Me.btnAutoMode.Text = "Write"
            End Select

            Me.lblName.Text = .ChannelName
            Me.btnIn.Text = .InputName
            Me.btnOut.Text = .OutputName

            ' Button colors hold the on/off state: a default color means off, which the click
            ' handlers below read back.
            Me.btnSolo.SetColor(CType(IIf(.Solo, GFButton.GFButtonColor.Green, GFButton.GFButtonColor.Default), GFButton.GFButtonColor))
            Me.btnMute.SetColor(CType(IIf(.Mute, GFButton.GFButtonColor.Yellow, GFButton.GFButtonColor.Default), GFButton.GFButtonColor))
            Me.btnRec.SetColor(CType(IIf(.Record, GFButton.GFButtonColor.Red, GFButton.GFButtonColor.Default), GFButton.GFButtonColor))
            Me.btnMonitor.SetColor(CType(IIf(.MonitorInput, GFButton.GFButtonColor.SkyBlue, GFButton.GFButtonColor.Default), GFButton.GFButtonColor))

            Me.PanControl.Value = .Pan
            Me.VolumeBar.Value = .Volume

            Me.btnPhase.SetColor(CType(IIf(.PhaseInvert, GFButton.GFButtonColor.SkyBlue, GFButton.GFButtonColor.LightGray), GFButton.GFButtonColor))

            ' For example a trim of 2 shows as "2.0 dB".
            Me.btnTrim.Text = Format(.Trim, "#0.0 dB")

        End With


        ChannelTotalArea = Me.Rect
        ChannelTotalArea.Height = Me.SignalSettingsContainer.Rect.Bottom - Me.TitleBarRect.Top
        Me.FindContainer().Invalidate(ChannelTotalArea)
    End Sub

    Private Sub btnMonitor_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnMonitor.Click
        ' Sets the flag to the opposite of what the button color shows (default color means off,
        ' so the click turns it on); the button is recolored only by
        ' AudioChannel_UpdateProperties. Mute, solo, record and phase work the same way.
        Me.AudioChannel.MonitorInput = btnMonitor.UsingDefaultColor
    End Sub

    Private Sub btnMute_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnMute.Click
        Me.AudioChannel.Mute = btnMute.UsingDefaultColor
    End Sub

    Private Sub btnSolo_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnSolo.Click
        Me.AudioChannel.Solo = btnSolo.UsingDefaultColor
    End Sub

    Private Sub btnRec_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnRec.Click
        Me.AudioChannel.Record = btnRec.UsingDefaultColor
    End Sub

    Private Sub btnIn_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnIn.Click
        Dim con As GFControlContainer = Me.FindContainer()

        ' The device menu opens at the button's lower left, and the text is updated only when the
        ' call reports True.
        If Me.AudioChannel.ShowInputDeviceMenu(con, Me.btnIn.Rect.Left, Me.btnIn.Rect.Bottom) Then
            Me.btnIn.Text = Me.AudioChannel.InputName
            Me.btnIn.Redraw()
        End If
    End Sub

    Private Sub btnOut_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnOut.Click
        Dim con As GFControlContainer = Me.FindContainer()

        If Me.AudioChannel.ShowOutputDeviceMenu(con, Me.btnOut.Rect.Left, Me.btnOut.Rect.Bottom) Then
            Me.btnOut.Text = Me.AudioChannel.OutputName
            Me.btnOut.Redraw()
        End If
    End Sub

    Private Sub VolumeBar_ValueChanged(ByVal NewValue As Double) Handles VolumeBar.ValueChanged
        Me.AudioChannel.SaveUndoState("Volume change", UndoStateTypeENUM.SignalSettings, 1, 0, False)

        ' The flag keeps the host's UpdateProperties echo from writing the value back into the bar
        ' being dragged.
        Me.CancelUpdateProperties = True
        Me.AudioChannel.Volume = NewValue
        Me.CancelUpdateProperties = False
    End Sub

    Private Sub PanControl_ValueChanged(ByVal NewValue As Double) Handles PanControl.ValueChanged
        Me.AudioChannel.SaveUndoState("Pan change", UndoStateTypeENUM.SignalSettings, 2, 0, False)
        Me.CancelUpdateProperties = True
        Me.AudioChannel.Pan = NewValue
        Me.CancelUpdateProperties = False
    End Sub

    Private Sub btnPhase_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnPhase.Click
        Me.AudioChannel.PhaseInvert = btnPhase.UsingDefaultColor
    End Sub

    Private Sub btnAutoMode_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnAutoMode.Click
        ' Cycles the mode through three values, wrapping from 2 back to 0.
        Dim AutoMode As Integer = (CInt(AudioChannel.AutomationMode) + 1) Mod 3
        Me.AudioChannel.AutomationMode = CType(AutoMode, AutomationMode_Enum)
    End Sub



    ''' <summary>
    ''' Sends the edited copy from the matching panel to the host, then replaces it with a fresh
    ''' clone of the host's data so the panel shows what the host actually kept; only the first
    ''' panel with that ID is handled.
    ''' </summary>
    Private Sub AuxPanel_SettingsChanged(ByVal AuxID As Object)

        Dim AuxPanl As GFAuxPanel
        Dim Ob As List(Of GFControlClass) = Me.InsertsAuxContainer.GetChildControls
        For Each obj As GFControlClass In Ob
            If TypeOf obj Is GFAuxPanel Then

                AuxPanl = CType(obj, GFAuxPanel)
                If AuxPanl.AuxData.ID = AuxID Then
                    AudioChannel.ChangeAuxSettings(AuxID, AuxPanl.AuxData)
                    AuxPanl.AuxData = CType(AudioChannel.AuxData(AuxID).Clone(), AuxDataClass)
                    AuxPanl.Update()
                    AuxPanl.Redraw()
                    Exit Sub
                End If
            End If
        Next
    End Sub

    Private Sub InsertPanel_EffectBypassChanged(ByVal EffID As Object, ByVal Bypass As Boolean) Handles InsertPanel.EffectBypassChanged
        'bypass update
        Me.AudioChannel.SaveUndoState(Settings.InsertCaption & " bypass status", UndoStateTypeENUM.FxList, 1, 1, False)
        Me.PassInsertListToHost()
    End Sub

    ''' <summary>
    ''' Sends the panel's current order and bypass flags to the host as new InsertDataClass entries,
    ''' with the position as InsertNumber and "-" as every name.
    ''' </summary>
    Private Sub PassInsertListToHost()
        'Pass list back to controlling object
        Dim modList As List(Of InsertDataClass) = New List(Of InsertDataClass)


        For i As Integer = 0 To Me.InsertPanel.InsertList.Count - 1
            Dim Obj As GFInsertPanel.InsertObj = Me.InsertPanel.InsertList(i)
            Dim ID As New InsertDataClass()
            ID.ID = Obj.ID
            ID.Name = "-"
            ID.InsertNumber = i
            ID.Bypass = Obj.Bypass
            modList.Add(ID)
        Next


        ' If the host rejects the list, the panel is rebuilt from the host's data, undoing the
        ' order or bypass change shown on screen.
        If Not Me.AudioChannel.ChangeInsertSettings(modList) Then
            'Put back original state
            Me.AudioChannel_UpdateAllInserts()
            Me.InsertPanel.Redraw()
        End If
    End Sub

    Private Sub InsertPanel_EffectShowContextMenu(ByVal EffID As Object) Handles InsertPanel.EffectShowContextMenu
        Me.AudioChannel.ShowInsertContextMenu(EffID, Me.FindContainer(), Me.InsertPanel.MouseUpX, Me.InsertPanel.MouseUpY)
    End Sub

    Private Sub InsertPanel_EffectShowWindow(ByVal EffID As Object) Handles InsertPanel.EffectShowWindow
        Me.AudioChannel.ShowInsertGUI(EffID)
    End Sub

    Private Sub InsertPanel_ListOrderChanged() Handles InsertPanel.ListOrderChanged
        Me.AudioChannel.SaveUndoState(Settings.InsertCaption & " order change", UndoStateTypeENUM.FxList, 2, 1, False)
        Me.PassInsertListToHost()
    End Sub

    Private Sub InsertPanel_ShowWorkAreaContextMenu() Handles InsertPanel.ShowWorkAreaContextMenu
        Me.AudioChannel.ShowInsertWorkAreaContextMenu(Me.FindContainer(), Me.InsertPanel.MouseUpX, Me.InsertPanel.MouseUpY)
    End Sub

    ''' <summary>
    ''' Full refresh: aux panels, inserts, properties and VU meter mode, in that order.
    ''' </summary>
    Private Sub AudioChannel_UpdateALL() Handles AudioChannel.UpdateALL
        Me.AudioChannel_UpdateAllAux()
        Me.AudioChannel_UpdateAllInserts()
        Me.AudioChannel_UpdateProperties()
        Me.AudioChannel_UpdateVUMeterMode(Me)
    End Sub

    Sub UpdateAllProperties()
        Me.AudioChannel_UpdateALL()
    End Sub

    Private Sub InsertsAuxContainer_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs) Handles InsertsAuxContainer.Click
        ' Only a right click opens the aux context menu, at the click position.
        If Button.KeyCode = Keys.RButton Then
            Me.AudioChannel.ShowAuxWorkAreaContextMenu(Me.FindContainer(), X, Y)
        End If

    End Sub


    ''' <summary>
    ''' While the channel records and the meter is not locked to output mode, the record levels are
    ''' shown; otherwise the output levels.
    ''' </summary>
    Public Sub SetVUMeterValue(ByVal OutputValueLeft As Double, ByVal OutputValueRight As Double, ByVal RECValueLeft As Double, ByVal RECValueRight As Double)

        If Me.AudioChannel.Record And (Not Me.AudioChannel.VU_Meter_AlwaysOutputMode) Then
            Me.VUMeter.SetValue(RECValueLeft, RECValueRight)
        Else
            Me.VUMeter.SetValue(OutputValueLeft, OutputValueRight)
        End If
    End Sub

    ''' <summary>
    ''' Draws a 4-pixel strip 5 pixels left of each automated control, inset one pixel top and
    ''' bottom, in that automation's color; a volume bar at (30, 100) sized 150x20 gets a strip at
    ''' (25, 101) sized 4x18.
    ''' </summary>
    Public Overrides Sub Handler_PaintForeground(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim AuxRect As Rectangle
        Dim info As iAutomation = Me.AudioChannel.AutomationInfo

        If info.HasVolumeAutomation Then
            AuxRect = Me.VolumeBar.Rect
            AuxRect.Offset(-5, 1)
            AuxRect.Width = 4
            AuxRect.Height -= 2
            Using br As New SolidBrush(info.VolumeColor)
                e.Graphics.FillRectangle(br, AuxRect)
            End Using
            e.Graphics.DrawRectangle(Pens.DimGray, AuxRect)
        End If

        If info.HasPanAutomation Then
            AuxRect = Me.PanControl.Rect
            AuxRect.Offset(-5, 1)
            AuxRect.Width = 4
            AuxRect.Height -= 2
            Using br As New SolidBrush(info.PanColor)
                e.Graphics.FillRectangle(br, AuxRect)
            End Using
            e.Graphics.DrawRectangle(Pens.DimGray, AuxRect)
        End If

        If info.HasTrimAutomation Then
            AuxRect = Me.btnTrim.Rect
            AuxRect.Offset(-5, 1)
            AuxRect.Width = 4
            AuxRect.Height -= 2
            Using br As New SolidBrush(info.TrimColor)
                e.Graphics.FillRectangle(br, AuxRect)
            End Using
            e.Graphics.DrawRectangle(Pens.DimGray, AuxRect)
        End If
    End Sub


    ''' <summary>
    ''' Automated controls are disabled during playback so manual input does not compete with the
    ''' automation.
    ''' </summary>
    Private Sub AudioChannel_StartPlayback() Handles AudioChannel.StartPlayback
        If Me.AudioChannel.AutomationInfo.HasVolumeAutomation Then Me.VolumeBar.Enabled = False
        If Me.AudioChannel.AutomationInfo.HasPanAutomation Then Me.PanControl.Enabled = False
        If Me.AudioChannel.AutomationInfo.HasTrimAutomation Then Me.btnTrim.Enabled = False
    End Sub

    ''' <summary>
    ''' Re-enables all three controls, whether or not they were automated.
    ''' </summary>
    Private Sub AudioChannel_StopPlayback() Handles AudioChannel.StopPlayback
        Me.VolumeBar.Enabled = True
        Me.PanControl.Enabled = True
        Me.btnTrim.Enabled = True
    End Sub

    ''' <summary>
    ''' Refreshes only the automated values, presumably as playback moves them.
    ''' </summary>
    Public Sub UpdateAutomatedProperties() Handles AudioChannel.UpdateAutomatedProperties
        If Me.AudioChannel.AutomationInfo.HasVolumeAutomation Then
            Me.VolumeBar.Value = Me.AudioChannel.Volume
            Me.VolumeBar.Redraw()
        End If

        If Me.AudioChannel.AutomationInfo.HasPanAutomation Then
            Me.PanControl.Value = Me.AudioChannel.Pan
            Me.PanControl.Redraw()
        End If

        If Me.AudioChannel.AutomationInfo.HasTrimAutomation Then
            Me.btnTrim.Text = Format(Me.AudioChannel.Trim, "#0.0 dB")
            Me.btnTrim.Redraw()
        End If
    End Sub

    Private Sub AudioChannel_UpdateTitleBar() Handles AudioChannel.UpdateTitleBar
        Me.lblName.Text = AudioChannel.ChannelName
    End Sub

    ''' <summary>
    ''' Left clicks on the panels and labels below route to the title bar handler, so clicking
    ''' almost anywhere on the strip selects it.
    ''' </summary>
    Private Sub SignalSettingsContainer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SignalSettingsContainer.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then lblName_MouseUp(sender, e)
    End Sub

    Private Sub InOutSettingsContainer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles InOutSettingsContainer.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then lblName_MouseUp(sender, e)
    End Sub

    Private Sub InsertsAuxContainer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles InsertsAuxContainer.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then lblName_MouseUp(sender, e)
    End Sub

    Private Sub lbls_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lblIn.MouseUp, lblOut.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then lblName_MouseUp(sender, e)
    End Sub

    ''' <summary>
    ''' Uses the same condition as SetVUMeterValue, so the background color tells which levels the
    ''' meter is showing.
    ''' </summary>
    Private Sub AudioChannel_UpdateVUMeterMode(ByVal Sender As Object) Handles AudioChannel.UpdateVUMeterMode

        If Me.AudioChannel.Record And (Not Me.AudioChannel.VU_Meter_AlwaysOutputMode) Then
            Me.VUMeter.BackColor = Color.FromArgb(-4165520)
        Else
            Me.VUMeter.BackColor = Me.VUMeter.DefaultBackColor
        End If
        Me.VUMeter.Redraw()
    End Sub

    Private Sub VUMeter_RightClicked() Handles VUMeter.RightClicked
        ' Only flips the flag; the meter changes color when AudioChannel_UpdateVUMeterMode runs.
        Me.AudioChannel.VU_Meter_AlwaysOutputMode = Not Me.AudioChannel.VU_Meter_AlwaysOutputMode
    End Sub

    Private Sub lblVol_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lblVol.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then lblName_MouseUp(sender, e)
    End Sub

    Private Sub lblTrim_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lblTrim.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then lblName_MouseUp(sender, e)
    End Sub

    Private Sub lblEffects_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lblEffects.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then lblName_MouseUp(sender, e)
    End Sub

End Class
