''' <summary>
''' Editor window for the saturation effect: three knobs map to parameters 0, 1 and 2 of
''' FxSaturation, with ranges taken from its shared MinValues/MaxValues arrays. Knob moves are sent
''' through Program_SetDeNormalizedParameter, and evUpdateControls reads the display values back
''' into the knobs. The Loaded flag keeps those updates off until the knobs have been laid out.
''' </summary>
Public Class frmSaturation
    Inherits frmVSTHolder
    Public WithEvents VSTSaturation As DrateRix.FxSaturation
    ''' <summary>
    ''' Each knob is bound to one parameter index by the handlers below: saturation is 0, harmonics
    ''' 1 and gain 2.
    ''' </summary>
    Private WithEvents FactorCtrl As New GUIControls.GFPotParameter("Saturation", "", 32, 32)
    Private WithEvents HarmonicsCtrl As New GUIControls.GFPotParameter("Harmonics", "", 32, 32)
    Private WithEvents GainCtrl As New GUIControls.GFPotParameter("Gain", "dB", 32, 32)
    Private Loaded As Boolean
#Region "GUI Controls"
    Private Sub LoadGFControls()
        GfControlContainer1.BackColor = Color.WhiteSmoke

        ' Knobs sit 82 pixels apart, so their left edges are at 16, 98 and 180.
        Dim r As New Rectangle(16, 4, 60, 70)
        FactorCtrl.Rect = r

        r.Offset(82, 0)
        HarmonicsCtrl.Rect = r

        r.Offset(82, 0)
        GainCtrl.Rect = r

        FactorCtrl.MinValue = AudioEngine.DrateRix.FxSaturation.MinValues(0)
        FactorCtrl.MaxValue = AudioEngine.DrateRix.FxSaturation.MaxValues(0)
        FactorCtrl.FormatString = "#0 %"

        HarmonicsCtrl.MinValue = AudioEngine.DrateRix.FxSaturation.MinValues(1)
        HarmonicsCtrl.MaxValue = AudioEngine.DrateRix.FxSaturation.MaxValues(1)
        HarmonicsCtrl.FormatString = "#0 %"

        GainCtrl.MinValue = AudioEngine.DrateRix.FxSaturation.MinValues(2)
        GainCtrl.MaxValue = AudioEngine.DrateRix.FxSaturation.MaxValues(2)
        GainCtrl.FormatString = "#0.0"


        GfControlContainer1.AddControl(FactorCtrl)
        GfControlContainer1.AddControl(HarmonicsCtrl)
        GfControlContainer1.AddControl(GainCtrl)

        Loaded = True
    End Sub

    Private Sub frmSaturation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The container must be placed and scaled before LoadGFControls adds the knobs and sets
        ' Loaded.
        CtrlContainer1.Controls.Add(GfControlContainer1)
        ScaleToDPI()
        LoadGFControls()
    End Sub

    Private Sub VSTSaturation_evUpdateControls() Handles VSTSaturation.evUpdateControls
        ' The effect can raise the event before the form has loaded, and the knobs would have no
        ' layout or range yet.
        If Loaded Then
            FactorCtrl.CurValue = VSTSaturation.Program_GetDeNormalizedParamValue(0)
            HarmonicsCtrl.CurValue = VSTSaturation.Program_GetDeNormalizedParamValue(1)
            GainCtrl.CurValue = VSTSaturation.Program_GetDeNormalizedParamValue(2)
            GfControlContainer1.Refresh()
        End If
    End Sub

    Private Sub FactorCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles FactorCtrl.ValueChanged
        VSTSaturation.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub

    Private Sub HarmonicsCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles HarmonicsCtrl.ValueChanged
        VSTSaturation.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub

    Private Sub GainCtrl_RClick(ByVal Sender As Object) Handles GainCtrl.RClick
        ' A right click resets gain to 0 in display units, i.e. 0 dB.
        VSTSaturation.Program_SetDeNormalizedParameter(2, 0)
    End Sub

    Private Sub GainCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles GainCtrl.ValueChanged
        VSTSaturation.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub
#End Region
End Class
