Partial Public Class MidiChannelController

    ''' <summary>
    ''' Volume and automation mode on the first row, velocity and pan on the second.
    ''' </summary>
    Private Sub Create_SignalSettingsContainer()
        ' Rect.Bottom of the InOut panel is turned into an offset from this controller's top, so
        ' the InOut panel must already be placed when this runs.
        With SignalSettingsContainer
            .Rect.Width = PanelsWidth
            .Rect.Height = 44
            .Rect.Y = InOutSettingsContainer.Rect.Bottom - Rect.Top
            .Rect.X = 1
            .ShowBorder = False
        End With
        AddControl(SignalSettingsContainer, True)

        ' One Font object is shared by both labels.
        Dim font As New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim lblVol As New GFLabel("Vol"), lblVel As New GFLabel("Vel")
        lblVol.Font = font
        lblVel.Font = font
        ' There are two rows 22 px apart, at y 2-3 and 24-25, both inside the 44 px panel.
        lblVol.Rect = New Rectangle(2, 3, 26, 16)
        lblVel.Rect = New Rectangle(2, 25, 26, 16)

        ' MIDI volume 0..127 and velocity in percent, 0..300 as the velocity automation lane.
        VolumeBar = New GFHTrackBar
        VolumeBar.MinValue = 0
        VolumeBar.MaxValue = 127
        VolumeBar.Rect = New Rectangle(32, 2, 96, 18)
        ' At x 168 with width 44 this ends at 212, the same right edge as PanControl, btnPatch (46
        ' + 166) and the transpose bar (2 + 210).
        btnAutoMode = New GFButton("Read", "Automation mode: Read, Write or Both")
        btnAutoMode.Rect = New Rectangle(168, 2, 44, 18)

        VelocityBar = New GFHTrackBar
        VelocityBar.MinValue = 0
        VelocityBar.MaxValue = 300
        VelocityBar.Rect = New Rectangle(32, 24, 96, 18)
        ' Fills the gap between the velocity bar, which ends at 32 + 96 = 128, and PanControl at
        ' 168.
        btnPan = New GFButton("Pan", "Pan: drag left or right")
        btnPan.Style = GFButton.ButtonStyle.Flat
        btnPan.Rect = New Rectangle(132, 24, 30, 18)
        PanControl = New GFPanControl
        PanControl.Rect = New Rectangle(168, 24, 44, 18)

        SignalSettingsContainer.AddControl(lblVol, False)
        SignalSettingsContainer.AddControl(VolumeBar, False)
        SignalSettingsContainer.AddControl(btnAutoMode, False)
        SignalSettingsContainer.AddControl(lblVel, False)
        SignalSettingsContainer.AddControl(VelocityBar, False)
        SignalSettingsContainer.AddControl(btnPan, False)
        SignalSettingsContainer.AddControl(PanControl, False)
    End Sub

    ''' <summary>
    ''' Bank and patch menus on the first row, transpose on the second. ResizeVertical gives the
    ''' panel the height left under the signal settings.
    ''' </summary>
    Private Sub Create_InstrumentSettingsContainer()
        With InstrumentSettingsContainer
            .Rect.Width = PanelsWidth
            .Rect.Height = 44
            ' Depends on the signal panel's Rect, so Create_SignalSettingsContainer must run
            ' first.
            .Rect.Y = SignalSettingsContainer.Rect.Bottom - Rect.Top
            .Rect.X = 1
            .ShowBorder = False
        End With
        AddControl(InstrumentSettingsContainer, True)

        ' The captions are read from MidiChannel once, when the panel is built.
        btnBank = New GFButton(MidiChannel.BankText, "Bank")
        btnBank.Rect = New Rectangle(2, 2, 40, 18)
        btnBank.BackColor1 = Color.LightSteelBlue
        btnBank.BackColor2 = Color.LightSlateGray
        btnPatch = New GFButton(MidiChannel.PatchText, "Instrument (patch)")
        btnPatch.Rect = New Rectangle(46, 2, 166, 18)
        btnPatch.TextAlignment = GFButton.Alignment.RightIfDoesntFit
        btnPatch.BackColor1 = Color.LightSteelBlue
        btnPatch.BackColor2 = Color.LightSlateGray

        ' Two octaves either way, in semitones.
        TransposeBar.MinValue = -24
        ' TransposeBar is not created here, unlike the other controls, so it must already exist
        ' before this call.
        TransposeBar.MaxValue = 24
        TransposeBar.Title = "Transpose"
        TransposeBar.Rect = New Rectangle(2, 24, 210, 18)
        ' Loaded after MinValue and MaxValue, so the -24..24 range is in place when the channel's
        ' transpose is applied.
        TransposeBar.Value = MidiChannel.Transpose

        InstrumentSettingsContainer.AddControl(btnBank, False)
        InstrumentSettingsContainer.AddControl(btnPatch, False)
        InstrumentSettingsContainer.AddControl(TransposeBar, False)
    End Sub

End Class
