' Draws and drives a fixed-width channel strip for a MIDI channel: a coloured title bar with name,
' mute, solo, record and monitor buttons, an input/output panel, a signal-settings panel and an
' instrument panel stacked below it. Created builds the title bar first, then the panels, then
' pulls the channel's state into the controls. After that, the MidiChannel events
' (UpdateProperties, Resize, playback start/stop) keep the controls in step with the channel.
' Button clicks, slider changes and menu picks write back to the same MidiChannel object, saving
' undo state first for slider changes. TitleBarRect and the selection gradient brush must be
' rebuilt together whenever the title bar moves or is rescaled.
Imports System.Drawing.Drawing2D

Partial Public Class MidiChannelController
    Inherits GFControlClass

    ''' <summary>
    ''' Width before DPI scaling; the Width property and Created scale it through DpiX.
    ''' </summary>
    Public Const WidthDPI96 As Integer = 215
    Private Const PanelsWidth As Integer = 214
    ''' <summary>
    ''' The channel model this control shows and edits; it must be set before Created runs, because
    ''' building the title bar and the in/out panel already reads it.
    ''' </summary>
    Public WithEvents MidiChannel As iMidiChannel

    Private SignalSettingsContainer As New GFPanel
    Private InstrumentSettingsContainer As New GFPanel
    Private InOutSettingsContainer As New GFPanel

    Private WithEvents VelocityBar As GFHTrackBar
    Private WithEvents btnPan As GFButton
    Private WithEvents btnAutoMode As GFButton
    Private WithEvents VolumeBar As GFHTrackBar
    Private WithEvents TransposeBar As New GFHTrackBar

    Private WithEvents PanControl As GFPanControl

    Private WithEvents btnMute As GFButton
    Private WithEvents btnSolo As GFButton
    Private WithEvents btnRec As GFButton
    Private WithEvents btnMonitor As GFButton
    Private WithEvents btnPatch As GFButton
    Private WithEvents btnBank As GFButton
    Private WithEvents lblName As GFLabel
    Private WithEvents lblNumber As GFLabel
    Private WithEvents btnIn As GFButton
    Private WithEvents btnOut As GFButton

    ''' <summary>
    ''' Title colour index the cached brushes were built for; -1 matches no index, so the first
    ''' paint always builds them.
    ''' </summary>
    Private PrevColor As Integer = -1
    'Rectangles
    Private TitleBarRect As Rectangle
    Private TitleColorBrush As SolidBrush
    Private BackColorBrush As SolidBrush
    ''' <summary>
    ''' Replaced by a gradient brush the first time utilInitSelectedBrush runs.
    ''' </summary>
    Private SelectTitleBarBrush As Brush = New SolidBrush(Color.FromArgb(100, Color.White))


    Public ReadOnly Property Width() As Integer
        Get
            Return DpiX(WidthDPI96)
        End Get
    End Property
    Public ReadOnly Property HeightSmall() As Integer
        Get
            ' Title bar plus half the in/out panel plus a margin; e.g. with DpiY returning its
            ' input, 24 + 24/2 + 14 = 50, so the signal panel is cut off.
            Return TitleBarRect.Height + (InOutSettingsContainer.Rect.Height / 2) + DpiY(14)
        End Get
    End Property
    Public ReadOnly Property HeightMedium As Integer
        Get
            Return TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(2)
        End Get
    End Property
    Public ReadOnly Property HeightLarge As Integer
        Get
            Return TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(8) + DpiY(200)
        End Get
    End Property
    Public ReadOnly Property HeightHuge As Integer
        Get
            Return TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(8) + DpiY(300)
        End Get
    End Property
    ''' <summary>
    ''' Chooses a layout by comparing the control's height with title bar + in/out panel + signal
    ''' panel. If taller, all panels stack and the instrument panel takes the rest; if shorter, only
    ''' the signal panel sits under the title bar; if exactly equal, the in/out and signal panels
    ''' show without the instrument panel. Each panel is placed 1 pixel below the one above it.
    ''' </summary>
    Public Sub ResizeVertical()
        If Me.Rect.Height > (TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height) Then
            InOutSettingsContainer.SetRectangleTop(TitleBarRect.Bottom + 1)
            InOutSettingsContainer.Visible = True
            SignalSettingsContainer.SetRectangleTop(InOutSettingsContainer.Rect.Bottom + 1)
            InstrumentSettingsContainer.SetRectangleTop(SignalSettingsContainer.Rect.Bottom + 1)
            ' Stretches the instrument panel from its top down to the bottom of the control, e.g.
            ' control top 0, height 300, panel top 100 gives height 200.
            InstrumentSettingsContainer.Rect.Height = Rect.Height - (InstrumentSettingsContainer.Rect.Top - Rect.Top)
            InstrumentSettingsContainer.Visible = True
        ElseIf Rect.Height < (TitleBarRect.Height + SignalSettingsContainer.Rect.Height + InOutSettingsContainer.Rect.Height) Then
            SignalSettingsContainer.SetRectangleTop(TitleBarRect.Bottom + 1)
            InstrumentSettingsContainer.Visible = False
            InOutSettingsContainer.Visible = False
        Else
            InOutSettingsContainer.SetRectangleTop(TitleBarRect.Bottom + 1)
            InOutSettingsContainer.Visible = True
            SignalSettingsContainer.SetRectangleTop(InOutSettingsContainer.Rect.Bottom + 1)
            InstrumentSettingsContainer.Visible = False
        End If
    End Sub

#Region "Handlers"
    ''' <summary>
    ''' The selection brush is a gradient bound to TitleBarRect's position, so it is rebuilt
    ''' whenever the title bar moves.
    ''' </summary>
    Public Overrides Sub Handler_OffsetRectangle(ByVal addX As Integer, ByVal addY As Integer)
        TitleBarRect.Offset(addX, addY)
        utilInitSelectedBrush() 'could optimize here
    End Sub
    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
    End Sub
    Public Overrides Sub Handler_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Passes a release anywhere in the title bar to the name label's handler, so the whole bar
        ' behaves like the label for selection and double-click.
        If TitleBarRect.Contains(e.X, e.Y) Then lblName_MouseUp(sender, e)
    End Sub


    ''' <summary>
    ''' Detects double clicks itself: a second left release counts when it comes within the system
    ''' double-click time and lands inside a DoubleClickSize box centred on the previous click. The
    ''' Static locals persist across calls.
    ''' </summary>
    Private Sub lblName_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblName.MouseUp
      Static LastTitleBarClick As Integer = 0
      Static LastTitleBarClickX As Integer = 0
      Static LastTitleBarClickY As Integer = 0

      If e.Button = System.Windows.Forms.MouseButtons.Left Then
         If SystemInformation.DoubleClickTime > (Environment.TickCount - LastTitleBarClick) Then
            Dim dblClickRect As Rectangle
            With SystemInformation.DoubleClickSize
               dblClickRect = New Rectangle(LastTitleBarClickX - .Width / 2, LastTitleBarClickY - .Height / 2, .Width, .Height)
            End With
            If dblClickRect.Contains(e.X, e.Y) Then
               MidiChannel.TitleBarDoubleClick()
               ' Clearing the time means a third quick click begins a new pair and is not taken as
               ' another double click.
               LastTitleBarClick = 0
               Exit Sub
            End If
         End If
         ' Ctrl toggles this channel in the selection, Shift adds it, and a plain click clears the
         ' whole selection and selects only this channel.
         If IsCtrlKeyPressed() Then
            MidiChannel.Selected = Not (MidiChannel.Selected)
         ElseIf IsShiftKeyPressed() Then
            MidiChannel.Selected = True
         Else
            MidiChannel.ClearChannelSelection()
            MidiChannel.Selected = True
         End If
         LastTitleBarClickX = e.X
         LastTitleBarClickY = e.Y
         LastTitleBarClick = Environment.TickCount
      ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
         MidiChannel.TitleBarRightClick()
      End If
    End Sub

    ''' <summary>
    ''' Rebuilds the title and background brushes only when the title colour index changes,
    ''' disposing the previous pair. The background is the title colour with 50 taken off each RGB
    ''' component.
    ''' </summary>
    Private Sub CreateColorsBrush()
      If MidiChannel.TitleColorIndex <> PrevColor Then
            If TitleColorBrush IsNot Nothing Then TitleColorBrush.Dispose()
            If BackColorBrush IsNot Nothing Then BackColorBrush.Dispose()
            TitleColorBrush = New System.Drawing.SolidBrush(GFColor.GetColorObj(MidiChannel.TitleColorIndex).Color2)
            BackColorBrush = New System.Drawing.SolidBrush(ColorsUtil.AddRGB(TitleColorBrush.Color, -50, -50, -50))
            PrevColor = MidiChannel.TitleColorIndex
        End If
    End Sub
    ''' <summary>
    ''' Painting order matters: background over the whole control, then the title bar, then the
    ''' translucent white gradient when selected, then the black border, and finally the clip is
    ''' limited to the control's rectangle.
    ''' </summary>
    Public Overrides Function Handler_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) As Boolean
        With e.Graphics
            'Clear what we need to draw
            .ResetClip()
            CreateColorsBrush()
            .FillRectangle(BackColorBrush, Me.Rect)
            'Fill title
            .FillRectangle(TitleColorBrush, TitleBarRect)

         If MidiChannel.Selected Then
            Dim r As Rectangle = TitleBarRect
            .FillRectangle(SelectTitleBarBrush, r)
         End If

            'Borders
            .DrawRectangle(Pens.Black, Me.Rect)
            e.Graphics.SetClip(Me.Rect)
         End With
        Return True
    End Function

    ''' <summary>
    ''' Order matters. The width is set first because Create_TopToolbar sizes the title bar and
    ''' buttons from it. The title bar is built before the in/out panel, which is placed at its
    ''' bottom. UpdateProperties runs only after every control it writes to exists.
    ''' </summary>
    Protected Overrides Sub Created()
        Rect.Width = DpiX(WidthDPI96)
        Create_TopToolbar()
        Create_InOutContainer()
        Create_SignalSettingsContainer()
        Create_InstrumentSettingsContainer()

        Me.MidiChannel_UpdateProperties()
        utilInitSelectedBrush()
    End Sub

    Private Sub Create_InOutContainer()

        With InOutSettingsContainer
            .Rect.Width = PanelsWidth
            .Rect.Height = 24
            ' TitleBarRect was already offset to absolute coordinates at the end of
            ' Create_TopToolbar, so subtracting Rect.Top gives the title bar's bottom relative to
            ' this control.
            .Rect.Y = TitleBarRect.Bottom - Rect.Top
            .Rect.X = 1
        End With
        AddControl(InOutSettingsContainer, True)

        btnIn = New GFButton
        btnOut = New GFButton
        Dim linesFont As New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim lblIn As New GFLabel, lblOut As New GFLabel

        lblIn.Font = linesFont
        lblOut.Font = linesFont
        lblIn.Text = "In"
        lblOut.Text = "Out"

        With lblIn
            .Rect.X = 2
            .Rect.Y = 4
            .Rect.Height = 18
            .Rect.Width = 20
        End With
        With lblOut
            .Rect.X = 104
            .Rect.Y = 4
            .Rect.Height = 18
            .Rect.Width = 24
        End With

        ' The input label and button are added only when the channel shows input, but btnIn is
        ' still created, so later code that sets its text still has an object.
        If MidiChannel.ShowInput Then
            InOutSettingsContainer.AddControl(lblIn, False)
        End If
        InOutSettingsContainer.AddControl(lblOut, False)

        With btnIn
            .Rect.X = 20
            .Rect.Y = 2
            .Rect.Height = 18
            .Rect.Width = 80
        End With
        btnIn.Text = "Input 1"
        btnIn.BackColor1 = Color.LightSteelBlue
        btnIn.BackColor2 = Color.LightSlateGray
        With btnOut
            .Rect.X = 130
            .Rect.Y = 2
            .Rect.Height = 18
            .Rect.Width = 80
        End With
        btnOut.Text = "Output 1"
        btnOut.BackColor1 = Color.LightSteelBlue
        btnOut.BackColor2 = Color.LightSlateGray

        If MidiChannel.ShowInput Then
            InOutSettingsContainer.AddControl(btnIn, False)
        End If
        InOutSettingsContainer.AddControl(btnOut, False)

    End Sub
    ''' <summary>
    ''' Lays out the title buttons from right to left, each one taking a copy of buttonRect
    ''' (Rectangle is a structure). With DpiX returning its input and width 215: Monitor at
    ''' 215-20-2=193, Rec at 193-22=171, Solo at 171-28=143 (a wider gap), Mute at 143-22=121. The
    ''' name label fills from x=2 up to Mute, so it is 119 wide.
    ''' </summary>
    Private Sub Create_TopToolbar()

        btnMute = New GFButton
        btnSolo = New GFButton
        btnRec = New GFButton
        btnMonitor = New GFButton
        lblName = New GFLabel
        lblNumber = New GFLabel

        TitleBarRect.Width = Rect.Width
        TitleBarRect.Height = 24

        Dim buttonsFont As New Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel)
        Dim buttonRect As New Rectangle(0, 2, 20, 20)

        btnMonitor.Rect = buttonRect
        btnMonitor.Rect.X = Rect.Width - DpiX(buttonRect.Width) - DpiX(2)
        btnMonitor.Text = "L"
        btnMonitor.ToolTip = "Listen to/Monitor Input"
        btnMonitor.Font = buttonsFont

        btnRec.Rect = buttonRect
        btnRec.Rect.X = btnMonitor.Rect.X - buttonRect.Width - 2
        btnRec.Text = "R"
        btnRec.ToolTip = "Set this channel for recording"
        btnRec.Font = buttonsFont

        btnSolo.Rect = buttonRect
        btnSolo.Rect.X = btnRec.Rect.X - buttonRect.Width - 8
        btnSolo.Text = "S"
        btnSolo.ToolTip = "Solo channel"
        btnSolo.Font = buttonsFont

        btnMute.Rect = buttonRect
        btnMute.Rect.X = btnSolo.Rect.X - buttonRect.Width - 2
        btnMute.Text = "M"
        btnMute.ToolTip = "Mute channel"
        btnMute.Font = buttonsFont

        lblName.Font = buttonsFont
        With lblName
            .Rect.X = 2
            .Rect.Y = 2
            .Rect.Height = TitleBarRect.Height - .Rect.Y
            .Rect.Width = btnMute.Rect.X - .Rect.X
        End With
        lblName.Text = MidiChannel.ChannelName
        lblName.TextAlign = ContentAlignment.MiddleLeft

        AddControl(lblName, True)
        ' Record and Monitor are added only for channels that show a record button; both are still
        ' positioned, since Solo and Mute are placed relative to them.
        If MidiChannel.ShowRecordButton Then
            AddControl(btnRec, True)
            AddControl(btnMonitor, True)
        End If

        AddControl(btnSolo, True)
        AddControl(btnMute, True)

        ' Moves the title bar from control-relative to absolute coordinates; later layout and hit
        ' tests assume this.
        TitleBarRect.Offset(Rect.X, Rect.Y)
    End Sub

    ''' <summary>
    ''' Scales the title bar height, then re-spaces Rec, Solo and Mute to the left of Monitor using
    ''' scaled gaps of 2, 8 and 2 and Monitor's width, which all four buttons share. It also aligns
    ''' all four tops 2 scaled pixels below the control's top.
    ''' </summary>
    Protected Overrides Sub ScaleByDPI(Optional KeepPosition As Boolean = False)
        TitleBarRect.Height = DpiY(TitleBarRect.Height)
        'buttons here
        btnRec.SetRectangleLeft(btnMonitor.Rect.X - btnMonitor.Rect.Width - DpiX(2))
        btnSolo.SetRectangleLeft(btnRec.Rect.X - btnMonitor.Rect.Width - DpiX(8))
        btnMute.SetRectangleLeft(btnSolo.Rect.X - btnMonitor.Rect.Width - DpiX(2))

        btnMonitor.SetRectangleTop(DpiY(2) + Rect.Y)
        btnRec.SetRectangleTop(DpiY(2) + Rect.Y)
        btnSolo.SetRectangleTop(DpiY(2) + Rect.Y)
        btnMute.SetRectangleTop(DpiY(2) + Rect.Y)
        utilInitSelectedBrush()
    End Sub
    ''' <summary>
    ''' Builds a top-to-bottom white gradient over the current TitleBarRect, creating the new brush
    ''' before disposing the old one.
    ''' </summary>
    Private Sub utilInitSelectedBrush()
        Dim r As Rectangle = TitleBarRect
        Dim oldBrush As Brush = SelectTitleBarBrush
        SelectTitleBarBrush = New LinearGradientBrush(r, Color.FromArgb(230, Color.White), Color.FromArgb(180, Color.White), LinearGradientMode.Vertical)
        If oldBrush IsNot Nothing Then oldBrush.Dispose()
    End Sub


    Public Sub New()
        Me.Name = "AudioChannelController"
        ManageDPI = True
    End Sub
#End Region

#Region "MidiChannel Events"

#Region "Paint Foreground Handlers"
    ''' <summary>
    ''' Scales a 96-DPI value vertically, or returns it unchanged when ManageDPI is off; DpiX does
    ''' the same horizontally.
    ''' </summary>
    Private Function DpiY(ByVal value As Integer) As Integer
        If ManageDPI Then
            Return DPI.ScaleY(value)
        Else
            Return value
        End If
    End Function
    Private Function DpiX(ByVal value As Integer) As Integer
        If ManageDPI Then
            Return DPI.ScaleX(value)
        Else
            Return value
        End If
    End Function

#End Region

    Private Sub MidiChannel_Resize() Handles MidiChannel.Resize
        Me.ResizeVertical()
    End Sub
    ''' <summary>
    ''' For each automated parameter, draws a 4-pixel strip in the automation colour just left of
    ''' its control, inset 1 pixel top and bottom. For example, a VolumeBar at (100,50,80,20) gives
    ''' a marker at (95,51,4,18). Each brush is disposed after the fill.
    ''' </summary>
    Public Overrides Sub Handler_PaintForeground(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim r As Rectangle
        With MidiChannel.AutomationInfo
            'Draw volume automation markers
        If .HasVolumeAutomation Then
            r = VolumeBar.Rect : r.Offset(-5, 1) : r.Width = 4 : r.Height = r.Height - 2
            Using b As New SolidBrush(.VolumeColor)
                e.Graphics.FillRectangle(b, r)
            End Using
            e.Graphics.DrawRectangle(Pens.DimGray, r)
        End If
        If .HasPanAutomation Then
            r = PanControl.Rect : r.Offset(-5, 1) : r.Width = 4 : r.Height = r.Height - 2
            Using b As New SolidBrush(.PanColor)
                e.Graphics.FillRectangle(b, r)
            End Using
            e.Graphics.DrawRectangle(Pens.DimGray, r)
        End If
        If .HasTrimAutomation Then
            r = VolumeBar.Rect : r.Offset(-5, 1) : r.Width = 4 : r.Height = r.Height - 2
            Using b As New SolidBrush(.TrimColor)
                e.Graphics.FillRectangle(b, r)
            End Using
            e.Graphics.DrawRectangle(Pens.DimGray, r)
        End If
    End With
    End Sub

    ''' <summary>
    ''' Copies the channel's automation mode, name, device names, button states and signal values
    ''' into the controls. Each toggle button shows its coloured state when the flag is set and the
    ''' default colour otherwise.
    ''' </summary>
    Private Sub MidiChannel_UpdateProperties() Handles MidiChannel.UpdateProperties
        Dim r As Rectangle

        With MidiChannel
            'Update automation display status
            Select Case .AutomationMode
                Case iAudioChannelDefinitions.AutomationMode_Enum.Both
                    btnAutoMode.Text = "Both"
                Case iAudioChannelDefinitions.AutomationMode_Enum.Read
                    btnAutoMode.Text = "Read"
                Case iAudioChannelDefinitions.AutomationMode_Enum.Write
                    btnAutoMode.Text = "Write"
            End Select

            lblName.Text = .ChannelName

            'Input name
            btnIn.Text = .InputName
            btnOut.Text = .OutputName

            'Button states
            btnSolo.SetColor(IIf(.Solo, GFButton.GFButtonColor.Green, GFButton.GFButtonColor.Default))
            btnMute.SetColor(IIf(.Mute, GFButton.GFButtonColor.Yellow, GFButton.GFButtonColor.Default))
            btnRec.SetColor(IIf(.Record, GFButton.GFButtonColor.Red, GFButton.GFButtonColor.Default))
            btnMonitor.SetColor(IIf(.MonitorInput, GFButton.GFButtonColor.SkyBlue, GFButton.GFButtonColor.Default))

            'Set signal settings
            PanControl.Value = .Pan
            VolumeBar.Value = .Volume
            VelocityBar.Value = .Velocity


        End With

        'Calculate redraw rectangle
        r = Rect
        ' Invalidates only from the control's top down to the bottom of the signal panel, so the
        ' instrument panel is not repainted here.
        r.Height = SignalSettingsContainer.Rect.Bottom - TitleBarRect.Top
        Me.FindContainer.Invalidate(r)
    End Sub


    ''' <summary>
    ''' The button colour mirrors the channel flag, so a default-coloured button means the flag is
    ''' off and a click turns it on, and the reverse. The same pattern is used for Mute, Solo and
    ''' Record.
    ''' </summary>
    Private Sub btnMonitor_Click(Button As KeyEventArgs) Handles btnMonitor.Click
        MidiChannel.MonitorInput = btnMonitor.UsingDefaultColor
    End Sub
    Private Sub btnMute_Click(Button As KeyEventArgs) Handles btnMute.Click
        MidiChannel.Mute = btnMute.UsingDefaultColor
    End Sub
    Private Sub btnSolo_Click(Button As KeyEventArgs) Handles btnSolo.Click
        MidiChannel.Solo = btnSolo.UsingDefaultColor
    End Sub
    Private Sub btnRec_Click(Button As KeyEventArgs) Handles btnRec.Click
        MidiChannel.Record = btnRec.UsingDefaultColor
    End Sub

    ''' <summary>
    ''' Opens the input device menu anchored at the button's bottom-left corner and updates the
    ''' caption only when the menu call returns True. Output, bank and patch work the same way.
    ''' </summary>
    Private Sub btnIn_Click(Button As KeyEventArgs) Handles btnIn.Click
        Dim con As GFControlContainer = FindContainer()
        Dim x As Integer = btnIn.Rect.Left
        Dim y As Integer = btnIn.Rect.Bottom

        If MidiChannel.ShowInputDeviceMenu(con, x, y) Then
            btnIn.Text = MidiChannel.InputName
            btnIn.Redraw()
        End If
    End Sub
    Private Sub btnOut_Click(Button As KeyEventArgs) Handles btnOut.Click
        Dim con As GFControlContainer = FindContainer()
        Dim x As Integer = btnOut.Rect.Left
        Dim y As Integer = btnOut.Rect.Bottom

        If MidiChannel.ShowOutputDeviceMenu(con, x, y) Then
            btnOut.Text = MidiChannel.OutputName
            btnOut.Redraw()
        End If
    End Sub

    ''' <summary>
    ''' Undo state is saved before the new value is assigned. Each slider passes its own number: 1
    ''' volume, 2 pan, 3 velocity, 4 transpose.
    ''' </summary>
    Private Sub VolumeBar_ValueChanged(ByVal NewValue As Integer) Handles VolumeBar.ValueChanged
        MidiChannel.SaveUndoState("Volume change", UndoStateTypeENUM.SignalSettings, 1, 0, False)
        MidiChannel.Volume = NewValue
    End Sub

    Private Sub PanControl_ValueChanged(NewValue As Double) Handles PanControl.ValueChanged
        MidiChannel.SaveUndoState("Pan change", UndoStateTypeENUM.SignalSettings, 2, 0, False)
        MidiChannel.Pan = NewValue
    End Sub

    Private Sub btnAutoMode_Click(Button As KeyEventArgs) Handles btnAutoMode.Click
        ' Steps the mode through 0, 1 and 2 and wraps back, e.g. 2 becomes (2+1) Mod 3 = 0.
        Dim NewMode As Integer = (MidiChannel.AutomationMode + 1) Mod 3 '("Both", "Read", "Write")
        MidiChannel.AutomationMode = NewMode
    End Sub

    Private Sub VelocityBar_ValueChanged(ByVal NewValue As Integer) Handles VelocityBar.ValueChanged
        MidiChannel.SaveUndoState("Velocity change", UndoStateTypeENUM.SignalSettings, 3, 0, False)
        MidiChannel.Velocity = NewValue
    End Sub

    Private Sub btnBank_Click(Button As KeyEventArgs) Handles btnBank.Click
        Dim con As GFControlContainer = FindContainer()
        Dim x As Integer = btnBank.Rect.Left
        Dim y As Integer = btnBank.Rect.Bottom

        If MidiChannel.ShowBankMenu(con, x, y) Then
            btnBank.Text = MidiChannel.BankText
            btnBank.Redraw()
        End If
    End Sub
    Private Sub btnPatch_Click(Button As KeyEventArgs) Handles btnPatch.Click
        Dim con As GFControlContainer = FindContainer()
        Dim x As Integer = btnPatch.Rect.Left
        Dim y As Integer = btnPatch.Rect.Bottom

        If MidiChannel.ShowPatchMenu(con, x, y) Then
            btnPatch.Text = MidiChannel.PatchText
            btnPatch.Redraw()
        End If
    End Sub


    Private Sub TransposeBar_ValueChanged(ByVal NewValue As Integer) Handles TransposeBar.ValueChanged
        MidiChannel.SaveUndoState("Transpose change", UndoStateTypeENUM.SignalSettings, 4, 0, False)
        MidiChannel.Transpose = NewValue
    End Sub


    ''' <summary>
    ''' While playing, controls whose parameter is automated are disabled. StopPlayback re-enables
    ''' all three, whatever their automation state.
    ''' </summary>
    Private Sub MidiChannel_StartPlayback() Handles MidiChannel.StartPlayback
        If MidiChannel.AutomationInfo.HasVolumeAutomation Then VolumeBar.Enabled = False
        If MidiChannel.AutomationInfo.HasPanAutomation Then PanControl.Enabled = False
        If MidiChannel.AutomationInfo.HasVelocityAutomation Then VelocityBar.Enabled = False
    End Sub
    Private Sub MidiChannel_StopPlayback() Handles MidiChannel.StopPlayback
        VolumeBar.Enabled = True
        PanControl.Enabled = True
        VelocityBar.Enabled = True
    End Sub
    Public Sub UpdateAutomatedProperties() Handles MidiChannel.UpdateAutomatedProperties
    End Sub

    ''' <summary>
    ''' Updates only the name label; repainting it is left to other calls.
    ''' </summary>
    Private Sub MidiChannel_UpdateTitleBar() Handles MidiChannel.UpdateTitleBar
        lblName.Text = MidiChannel.ChannelName
    End Sub
#End Region

End Class
