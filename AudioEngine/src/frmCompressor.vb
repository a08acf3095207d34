' Editor window for the compressor effect, which lays out its custom-drawn controls by hand and
' connects them to compressor parameters 0 to 4. Loading adds the drawing container, scales for
' DPI and then builds the controls, and only after that does Loaded let evUpdateControls copy
' parameter values into them. Each control change writes one denormalized parameter back, and a
' timer drives the level and gain-reduction LED meters.
Option Strict On

Partial Public Class frmCompressor

    ''' <summary>
    ''' Set at the end of LoadGFControls; until then parameter updates are ignored because the
    ''' controls have no ranges or positions yet.
    ''' </summary>
    Private Loaded As Boolean

    Private Sub frmCompressor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.CtrlContainer1.Controls.Add(Me.GfControlContainer1)

        ScaleToDPI()

        LoadGFControls()

    End Sub

    Private Sub LoadGFControls()

        Me.GfControlContainer1.BackColor = Color.WhiteSmoke
        ' Three 60x70 controls sit in a row 68 px apart, at x 4, 72 and 140.
        Dim r As New Rectangle(4, 4, 60, 70)
        ThresholdCtrl.Rect = r
        r.Offset(68, 0)
        RatioCtrl.Rect = r
        r.Offset(68, 0)
        GainCtrl.Rect = r
        ' Each control takes its range from the compressor at the parameter index it edits: 0
        ' attack, 1 release, 2 ratio, 3 threshold, 4 gain.
        ThresholdCtrl.MinValue = FxCompressor.MinValues(3)
        ThresholdCtrl.MaxValue = FxCompressor.MaxValues(3)
        ThresholdCtrl.FormatString = "#0.0"

        RatioCtrl.MinValue = FxCompressor.MinValues(2)
        RatioCtrl.MaxValue = FxCompressor.MaxValues(2)
        ' The format shows the ratio as, for example, 4:1.
        RatioCtrl.FormatString = "#0.#:1"

        GainCtrl.MinValue = FxCompressor.MinValues(4)
        GainCtrl.MaxValue = FxCompressor.MaxValues(4)
        GainCtrl.FormatString = "#0.0"

        Me.GfControlContainer1.AddControl(ThresholdCtrl)
        Me.GfControlContainer1.AddControl(RatioCtrl)
        Me.GfControlContainer1.AddControl(GainCtrl)

        ' The sliders start 16 px to the right of the gain control (edge at 200), at x 216, with
        ' release 28 px below attack.
        r = New Rectangle(r.Right + 16, 8, 100, 20)
        AttackCtrl.Rect = r
        AttackCtrl.MinValue = FxCompressor.MinValues(0)
        AttackCtrl.MaxValue = FxCompressor.MaxValues(0)
        r.Offset(0, 28)
        ReleaseCtrl.MinValue = FxCompressor.MinValues(1)
        ReleaseCtrl.MaxValue = FxCompressor.MaxValues(1)
        ReleaseCtrl.Rect = r

        Me.GfControlContainer1.AddControl(AttackCtrl)
        Me.GfControlContainer1.AddControl(ReleaseCtrl)

        '--- LEDS --- 
        r = New Rectangle(70, 100, 200, 14)
        Me.LevelLedCtrl.Rect = r
        Me.LevelLedCtrl.TotalLeds = 10
        ' The level meter covers -36 dB to 0 dB over 10 LEDs, which gives 3.6 dB per LED.
        Me.LevelLedCtrl.MinValue = -36#
        Me.LevelLedCtrl.MaxValue = 0
        Me.LevelLedCtrl.CurValue = 0
        Me.LevelLedCtrl.LightedLedPen = Pens.DarkGreen
        Me.LevelLedCtrl.LightedLedBrush = CType(Brushes.LightGreen, SolidBrush)

        ' Each label takes the meter's row, is raised 4 px, starts at x 4 and is as wide as the
        ' meter's left offset of 70.
        Me.lblLevel.Rect = r
        Me.lblLevel.Rect.Y -= 4
        Me.lblLevel.Rect.X = 4
        Me.lblLevel.Rect.Width = r.X

        Me.GfControlContainer1.AddControl(Me.lblLevel)
        Me.GfControlContainer1.AddControl(Me.LevelLedCtrl)

        r.Offset(0, 20)
        Me.ReductionLedCtrl.Rect = r
        Me.ReductionLedCtrl.TotalLeds = 10
        Me.ReductionLedCtrl.MaxValue = 10
        Me.ReductionLedCtrl.CurValue = 0
        ' The reduction meter fills from the right, so more gain reduction lights LEDs leftward.
        Me.ReductionLedCtrl.LeftToRight = False

        Me.lblReduction.Rect = r
        Me.lblReduction.Rect.Y -= 4
        Me.lblReduction.Rect.X = 4
        Me.lblReduction.Rect.Width = r.X

        Me.GfControlContainer1.AddControl(Me.lblReduction)
        Me.GfControlContainer1.AddControl(Me.ReductionLedCtrl)

        Loaded = True

    End Sub

    ''' <summary>
    ''' Runs when the compressor raises evUpdateControls and copies its parameters into the controls
    ''' in real units.
    ''' </summary>
    Private Sub VSTCompressor_evUpdateControls() Handles VSTCompressor.evUpdateControls
        If Loaded = False Then Exit Sub

        ThresholdCtrl.CurValue = VSTCompressor.Program_GetDeNormalizedParamValue(3)
        RatioCtrl.CurValue = VSTCompressor.Program_GetDeNormalizedParamValue(2)
        GainCtrl.CurValue = VSTCompressor.Program_GetDeNormalizedParamValue(4)

        AttackCtrl.CurValue = VSTCompressor.Program_GetDeNormalizedParamValue(0)
        ReleaseCtrl.CurValue = VSTCompressor.Program_GetDeNormalizedParamValue(1)

        Me.GfControlContainer1.Refresh()
        Exit Sub
    End Sub


    Private Sub AttackCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles AttackCtrl.ValueChanged
        VSTCompressor.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub

    Private Sub ReleaseCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles ReleaseCtrl.ValueChanged
        VSTCompressor.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub

    Private Sub RatioCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles RatioCtrl.ValueChanged
        VSTCompressor.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub


    Private Sub ThresholdCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles ThresholdCtrl.ValueChanged
        VSTCompressor.Program_SetDeNormalizedParameter(3, NewValue)
    End Sub

    Private Sub GainCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles GainCtrl.ValueChanged
        VSTCompressor.Program_SetDeNormalizedParameter(4, NewValue)
    End Sub

    ''' <summary>
    ''' The timer polls the compressor: CurCompression is a gain factor turned into dB for the
    ''' reduction meter, and Avg_dB feeds the level meter directly.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If VSTCompressor Is Nothing = False Then
            Dim curValue As Double
            curValue = dB_Functions.Get_dB_from_Factor(VSTCompressor.CurCompression)
            ReductionLedCtrl.CurValue = curValue
            ReductionLedCtrl.Redraw()

            curValue = VSTCompressor.Avg_dB
            LevelLedCtrl.CurValue = curValue
            LevelLedCtrl.Redraw()
        End If
    End Sub
End Class
