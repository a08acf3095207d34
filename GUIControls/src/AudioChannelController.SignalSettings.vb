Partial Public Class AudioChannelController

    ''' <summary>
    ''' Trim, phase and automation mode on the first row, volume and pan on the second. The panel
    ''' sits under the in/out panel; ResizeVertical moves it when the layout changes.
    ''' </summary>
    Private Sub Create_SignalSettingsContainer()
        With Me.SignalSettingsContainer
            .Rect.Width = PanelsWidth
            ' 44 pixels holds two 18-pixel rows at Y 2 and 24, leaving 2 pixels under the second
            ' row (24 + 18 = 42).
            .Rect.Height = 44
            ' Y is relative to the controller's top, so the panel lands just under the in/out
            ' panel; when in/out settings are hidden, the next line puts it under the title bar
            ' instead.
            .Rect.Y = Me.InOutSettingsContainer.Rect.Bottom - Me.Rect.Top
            If Settings.ShowInOutSettings = False Then .Rect.Y = Me.TitleBarRect.Bottom - Me.Rect.Top
            .Rect.X = 1
            .ShowBorder = False
            If Settings.LightColors Then .BackBrush = Me.LightColor_Background
        End With
        Me.AddControl(Me.SignalSettingsContainer, True)

        ' Both labels share this one Font object.
        Dim font As New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel)

        Me.lblTrim = New GFLabel("Trim")
        Me.lblTrim.Font = font
        ' A 16-pixel label at Y 3 and an 18-pixel button at Y 2 share a centre line at Y 11, so
        ' the caption sits level with its control.
        Me.lblTrim.Rect = New Rectangle(2, 3, 28, 16)
        Me.btnTrim = New GFButton("0.0 dB", "Trim: press and drag up or down, right click resets")
        Me.btnTrim.Rect = New Rectangle(32, 2, 62, 18)
        Me.btnPhase = New GFButton("Ø", "Invert phase")
        Me.btnPhase.Rect = New Rectangle(98, 2, 22, 18)
        ' Rectangles are set whether or not the buttons are shown, so a hidden phase or automation
        ' button leaves its slot empty and nothing else moves.
        Me.btnPhase.Visible = AudioChannel.ShowPhaseButton
        Me.btnAutoMode = New GFButton("Read", "Automation mode: Read, Write or Both")
        Me.btnAutoMode.Rect = New Rectangle(168, 2, 44, 18)
        Me.btnAutoMode.Visible = AudioChannel.ShowAutomationButton

        Me.lblVol = New GFLabel("Vol")
        Me.lblVol.Font = font
        Me.lblVol.Rect = New Rectangle(2, 25, 24, 16)
        Me.VolumeBar = New GFHVolumeBar
        Me.VolumeBar.Rect = New Rectangle(32, 24, 96, 18)
        ' Pan caption; the control to its right does the work.
        Me.btnPan = New GFButton("Pan", "Pan: drag left or right")
        Me.btnPan.Style = GFButton.ButtonStyle.Flat
        Me.btnPan.Rect = New Rectangle(132, 24, 30, 18)
        Me.PanControl = New GFPanControl
        ' This has the same X and width as btnAutoMode above (168, 44), so the two rows line up on
        ' the right.
        Me.PanControl.Rect = New Rectangle(168, 24, 44, 18)

        With Me.SignalSettingsContainer
            .AddControl(Me.lblTrim, False)
            .AddControl(Me.btnTrim, False)
            .AddControl(Me.btnPhase, False)
            .AddControl(Me.btnAutoMode, False)
            .AddControl(Me.lblVol, False)
            .AddControl(Me.VolumeBar, False)
            .AddControl(Me.btnPan, False)
            .AddControl(Me.PanControl, False)
        End With
    End Sub

End Class
