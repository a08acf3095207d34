' Provides the editor for FxReverb, with three knobs for reverb size, first reflection and mix
' that are laid out and ranged from FxReverb's shared bounds when the form loads. Knob moves go to
' the effect in plain units. Whenever the effect raises evUpdateControls, the knobs are reset from
' its de-normalized values.
Imports GUIControls
Imports AudioEngine.FxUtil.Functions
Imports AudioEngine.FxUtil
Imports AudioEngine.DrateRix

Public Class frmReverb
    Inherits frmVSTHolder

    Public WithEvents VSTReverb As FxReverb

    Private WithEvents SizeCtrl As New GFPotParameter("Reverb Size", "Secs", 32, 32)
    Private WithEvents FirstReflexCtrl As New GFPotParameter("1st Reflection", "ms", 32, 32)
    Private WithEvents MixCtrl As New GFPotParameter("Mix", "", 32, 32)
    ''' <summary>
    ''' Set at the end of LoadGFControls; update events that arrive earlier are ignored because the
    ''' knobs are not placed yet.
    ''' </summary>
    Private Loaded As Boolean

    Private Sub LoadGFControls()
        GfControlContainer1.BackColor = Color.WhiteSmoke

        ' Uses the same 60-pixel knobs on an 82-pixel step as the equalizer editor, giving left
        ' edges of 16, 98 and 180.
        Dim ControlRect As New Rectangle(16, 4, 60, 70)

        SizeCtrl.Rect = ControlRect
        ControlRect.Offset(82, 0)

        FirstReflexCtrl.Rect = ControlRect
        ControlRect.Offset(82, 0)

        MixCtrl.Rect = ControlRect

        SizeCtrl.MinValue = FxReverb.MinValues(0)
        SizeCtrl.MaxValue = FxReverb.MaxValues(0)
        SizeCtrl.FormatString = "#0.0"

        FirstReflexCtrl.MinValue = FxReverb.MinValues(1)
        FirstReflexCtrl.MaxValue = FxReverb.MaxValues(1)
        FirstReflexCtrl.FormatString = "#0"

        MixCtrl.MinValue = FxReverb.MinValues(2)
        MixCtrl.MaxValue = FxReverb.MaxValues(2)
        ' The percent format multiplies by 100 for display, so a value of 0.25 shows as 25%.
        MixCtrl.FormatString = "#0%"

        GfControlContainer1.AddControl(SizeCtrl)
        GfControlContainer1.AddControl(FirstReflexCtrl)
        GfControlContainer1.AddControl(MixCtrl)

        Loaded = True
    End Sub

    Private Sub frmReverb_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CtrlContainer1.Controls.Add(GfControlContainer1)

        ScaleToDPI()

        LoadGFControls()
    End Sub

    Private Sub VSTReverb_evUpdateControls() Handles VSTReverb.evUpdateControls
        If Loaded = False Then Exit Sub

        SizeCtrl.CurValue = VSTReverb.Program_GetDeNormalizedParamValue(0)
        FirstReflexCtrl.CurValue = VSTReverb.Program_GetDeNormalizedParamValue(1)
        MixCtrl.CurValue = VSTReverb.Program_GetDeNormalizedParamValue(2)
        GfControlContainer1.Refresh()
    End Sub


    Private Sub SizeCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles SizeCtrl.ValueChanged
        ' Values are passed on unrounded, unlike the equalizer's frequency knob, which truncates
        ' to whole units.
        VSTReverb.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub

    Private Sub FirstReflexCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles FirstReflexCtrl.ValueChanged
        VSTReverb.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub

    Private Sub MixCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles MixCtrl.ValueChanged
        VSTReverb.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub

End Class
