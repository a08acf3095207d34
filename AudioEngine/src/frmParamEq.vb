' Provides the editor for FxParamEq: when the form loads, it places three knobs for frequency, Q
' and gain, ranged by the effect's shared MinValues and MaxValues. Knob moves are sent to the
' effect in plain units. Whenever the effect raises evUpdateControls, the knobs are reset from its
' de-normalized values.
Imports GUIControls
Imports AudioEngine.FxUtil.Functions
Imports AudioEngine.FxUtil
Imports AudioEngine.DrateRix

Public Class frmParamEq
    Inherits frmVSTHolder

    Public WithEvents VSTParamEq As FxParamEq

    Private WithEvents FreqCtrl As New GFPotParameter("Freq", "Hz", 32, 32)
    Private WithEvents QCtrl As New GFPotParameter("Q", "", 32, 32)
    Private WithEvents GainCtrl As New GFPotParameter("Gain", "dB", 32, 32)
    ''' <summary>
    ''' Set at the end of LoadGFControls; update events that arrive earlier are ignored because the
    ''' knobs are not placed yet.
    ''' </summary>
    Private Loaded As Boolean

    Private Sub LoadGFControls()
        GfControlContainer1.BackColor = Color.WhiteSmoke

        ' Knobs are 60 pixels wide and stepped 82 pixels apart, giving left edges of 16, 98 and
        ' 180.
        Dim ControlRect As New Rectangle(16, 4, 60, 70)

        FreqCtrl.Rect = ControlRect
        ControlRect.Offset(82, 0)

        QCtrl.Rect = ControlRect
        ControlRect.Offset(82, 0)

        GainCtrl.Rect = ControlRect

        FreqCtrl.MinValue = FxParamEq.MinValues(0)
        FreqCtrl.MaxValue = FxParamEq.MaxValues(0)
        FreqCtrl.FormatString = "#0"

        QCtrl.MinValue = FxParamEq.MinValues(1)
        QCtrl.MaxValue = FxParamEq.MaxValues(1)
        QCtrl.FormatString = "#0.0"

        GainCtrl.MinValue = FxParamEq.MinValues(2)
        GainCtrl.MaxValue = FxParamEq.MaxValues(2)
        GainCtrl.FormatString = "#0.0"

        GfControlContainer1.AddControl(FreqCtrl)
        GfControlContainer1.AddControl(QCtrl)
        GfControlContainer1.AddControl(GainCtrl)

        Loaded = True
    End Sub

    Private Sub frmParamEQ_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CtrlContainer1.Controls.Add(GfControlContainer1)

        ScaleToDPI()

        LoadGFControls()
    End Sub

    Private Sub VSTParamEQ_evUpdateControls() Handles VSTParamEq.evUpdateControls
        If Loaded = False Then Exit Sub

        FreqCtrl.CurValue = VSTParamEq.Program_GetDeNormalizedParamValue(0)
        QCtrl.CurValue = VSTParamEq.Program_GetDeNormalizedParamValue(1)
        GainCtrl.CurValue = VSTParamEq.Program_GetDeNormalizedParamValue(2)
        GfControlContainer1.Refresh()
    End Sub


    Private Sub FreqCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles FreqCtrl.ValueChanged
        ' Int truncates to whole hertz, matching the integer display format; for example, 1234.7
        ' becomes 1234.
        VSTParamEq.Program_SetDeNormalizedParameter(0, Int(NewValue))
    End Sub

    Private Sub QCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles QCtrl.ValueChanged
        VSTParamEq.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub

    Private Sub GainCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles GainCtrl.ValueChanged
        VSTParamEq.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub

End Class
