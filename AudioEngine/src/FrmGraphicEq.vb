''' <summary>
''' Provides the editor window of the graphic equalizer effect and keeps its on-screen controls in
''' step with the effect's parameters. On Load the custom controls are built in code and mapped to
''' effect parameter indices: 0 and 1 are the low cut switch and frequency, 2 to 11 the ten band
''' gains, 12 and 13 the hi cut switch and frequency, and 14 the output gain. User edits go straight
''' to the effect, in real units through Program_SetDeNormalizedParameter or as 0 or 1 for the two
''' switches. The effect's evUpdateControls event pulls all values back into the controls, but only
''' once Loaded shows they exist.
''' </summary>
Public Class frmGraphicEq
    Public WithEvents VSTGraphicEq As AudioEngine.DrateRix.FxGraphicEq

    Private WithEvents LowCutButton As New GUIControls.GFButton("On", "Turn on low cut")
    Private WithEvents HiCutButton As New GUIControls.GFButton("On", "Turn on hi cut")
    Private WithEvents LowCutFreq As New GUIControls.GFTextParameterCtrl("Low cut freq", "Hz")
    Private WithEvents HiCutFreq As New GUIControls.GFTextParameterCtrl("Hi cut freq", "kHz")

    ''' <summary>
    ''' Indices 0 to 9 are the band faders and 10 is the gain fader; each fader's Name holds this
    ''' index so one handler can map it to a parameter.
    ''' </summary>
    Dim Faders(10) As GUIControls.GFCommonFader
    Dim Loaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds every control at fixed pixel rectangles; the hi cut pair repeats the low cut layout
    ''' 330 px to the right. Ranges for the cut frequency boxes come from the effect's shared
    ''' MinValues and MaxValues at indices 1 and 13.
    ''' </summary>
    Private Sub LoadGFControls()
        Me.GfControlContainer1.BackColor = System.Drawing.Color.WhiteSmoke

        Dim K As Rectangle
        Dim LowCutRect As New Rectangle(150, 4, 32, 20)
        Dim LowCutParamRect As New Rectangle(8, 4, 150, 16)

        Dim L As GUIControls.GFLabel

        LowCutButton.Rect = LowCutRect
        LowCutFreq.Rect = LowCutParamRect
        LowCutFreq.ParameterBox_X = 80
        LowCutFreq.MinValue = AudioEngine.DrateRix.FxGraphicEq.MinValues(1)
        LowCutFreq.MaxValue = AudioEngine.DrateRix.FxGraphicEq.MaxValues(1)
        GfControlContainer1.AddControl(LowCutFreq)
        GfControlContainer1.AddControl(LowCutButton)

        'Position HiCut controls
        LowCutRect.Offset(330, 0)
        LowCutParamRect.Offset(330, 0)
        HiCutButton.Rect = LowCutRect
        HiCutFreq.Rect = LowCutParamRect
        HiCutFreq.ParameterBox_X = 80
        HiCutFreq.MinValue = AudioEngine.DrateRix.FxGraphicEq.MinValues(13)
        HiCutFreq.MaxValue = AudioEngine.DrateRix.FxGraphicEq.MaxValues(13)
        GfControlContainer1.AddControl(HiCutFreq)
        GfControlContainer1.AddControl(HiCutButton)

        'Position middle controls
        K = New Rectangle(16, 40, 40, 150)
        ' Ten band faders, 44 px apart, starting at X = 16. Each is titled with its band frequency
        ' rounded to whole Hz; the last one also gets " Hz" and is moved 8 px right and widened to
        ' 50 px to fit it.
        For I As Integer = 0 To 9
            Faders(I) = New GUIControls.GFCommonFader
            Faders(I).Rect = K
            Faders(I).Name = I
            Faders(I).Title = CInt(AudioEngine.DrateRix.FxGraphicEq.Freqs(I))
            If I = 9 Then
                Faders(I).Title += " Hz"
                Faders(I).Rect.X += 8
                Faders(I).Rect.Width = 50
            End If

            K.Offset(44, 0)
            GfControlContainer1.AddControl(Faders(I))
            AddHandler Faders(I).ValueChanged, AddressOf FreqGain_ValueChanged
        Next

        'Position gain fader
        K.Offset(20, 0)
        ' After the loop K.X is 16 + 10 x 44 = 456, so the extra 20 px offset puts the gain fader
        ' at 476.
        Faders(10) = New GUIControls.GFCommonFader
        Faders(10).Name = 10
        Faders(10).Rect = K
        Faders(10).Title = "Gain"
        Faders(10).TitleBrush = System.Drawing.Brushes.Crimson
        Faders(10).zOrder = 10
        K.Offset(44, 0)
        GfControlContainer1.AddControl(Faders(10))
        AddHandler Faders(10).ValueChanged, AddressOf FreqGain_ValueChanged


        ' The dB label follows the gain fader: K has moved on to 520, so the label sits at X = 504
        ' and Y = 190 - 16 = 174.
        L = New GUIControls.GFLabel("dB")
        L.Rect.X = K.Left - 16
        L.Rect.Width = 20
        L.Rect.Height = 20
        L.Rect.Y = K.Bottom - 16
        GfControlContainer1.AddControl(L)


        ' Set last, so evUpdateControls ignores events until every fader and box exists.
        Loaded = True
    End Sub

    Private Sub frmGraphicEQ_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CtrlContainer1.Controls.Add(Me.GfControlContainer1)
        ScaleToDPI()
        LoadGFControls()
    End Sub

    ''' <summary>
    ''' Copies every parameter from the effect into the controls in real units and colours each cut
    ''' button by its switch (a normalized value above 0.5 means on). A single Refresh redraws the
    ''' container afterwards.
    ''' </summary>
    Private Sub VSTGraphicEQ_evUpdateControls() Handles VSTGraphicEq.evUpdateControls

        If Loaded Then

            With VSTGraphicEq
                For I As Integer = 0 To 9
                    Faders(I).CurValue = .Program_GetDeNormalizedParamValue(2 + I)
                Next

                Faders(10).CurValue = .Program_GetDeNormalizedParamValue(14)
                LowCutFreq.CurValue = .Program_GetDeNormalizedParamValue(1)
                HiCutFreq.CurValue = .Program_GetDeNormalizedParamValue(13)

                If .Program_GetParamValue(0) > 0.5 Then
                    LowCutButton.SetColor(GUIControls.GFButton.GFButtonColor.Highlight)
                Else
                    LowCutButton.SetColor(GUIControls.GFButton.GFButtonColor.Default)
                End If

                If .Program_GetParamValue(12) > 0.5 Then
                    HiCutButton.SetColor(GUIControls.GFButton.GFButtonColor.Highlight)
                Else
                    HiCutButton.SetColor(GUIControls.GFButton.GFButtonColor.Default)
                End If

            End With

            GfControlContainer1.Refresh()

        End If


    End Sub

    ''' <summary>
    ''' Fader indices 0 to 9 map to parameter Index + 2 (band gains 2 to 11), and fader 10 maps to
    ''' 14, the output gain. Example: fader 3 sets parameter 5.
    ''' </summary>
    Private Sub FreqGain_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single)
        Dim Index As Integer = DirectCast(Sender, GUIControls.GFCommonFader).Name

        If Not Index = 10 Then
            VSTGraphicEq.Program_SetDeNormalizedParameter(Index + 2, NewValue)
        Else
            VSTGraphicEq.Program_SetDeNormalizedParameter(14, NewValue)
        End If

    End Sub

    Private Sub LowCutFreq_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles LowCutFreq.ValueChanged
        VSTGraphicEq.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub

    Private Sub HiCutFreq_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles HiCutFreq.ValueChanged
        VSTGraphicEq.Program_SetDeNormalizedParameter(13, NewValue)
    End Sub

    ''' <summary>
    ''' Toggles the normalized switch: a value below 0.5 becomes 1, otherwise 0. The button colour
    ''' is not changed here; it is set only in VSTGraphicEQ_evUpdateControls.
    ''' </summary>
    Private Sub LowCutButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LowCutButton.MouseUp
        If VSTGraphicEq.Program_GetParamValue(0) < 0.5 Then
            VSTGraphicEq.Program_SetParameter(0, 1)
        Else
            VSTGraphicEq.Program_SetParameter(0, 0)
        End If

    End Sub
    ''' <summary>
    ''' The same toggle for the hi cut switch at parameter 12.
    ''' </summary>
    Private Sub HiCutButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HiCutButton.MouseUp
        If VSTGraphicEq.Program_GetParamValue(12) < 0.5 Then
            VSTGraphicEq.Program_SetParameter(12, 1)
        Else
            VSTGraphicEq.Program_SetParameter(12, 0)
        End If

    End Sub
End Class
