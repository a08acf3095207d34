''' <summary>
''' Editor form for a flanger effect with three knobs (frequency, delay and mix) bound to parameter
''' indexes 0, 1 and 2 of the FxFlanger held in VSTFlanger. On Load, the custom control container is
''' placed in the form and scaled for DPI, and the knobs are laid out 82 pixels apart with ranges
''' taken from FxFlanger's MinValues and MaxValues. Turning a knob passes its real-unit value to
''' Program_SetDeNormalizedParameter. In the other direction, evUpdateControls reads the
''' de-normalized values back into the knobs, but only once Load has set Loaded.
''' </summary>
Public Class frmFlanger

    Public WithEvents VSTFlanger As AudioEngine.DrateRix.FxFlanger

    Private WithEvents FreqCtrl As New GUIControls.GFPotParameter("Freq", "Hz", 32, 32)
    Private WithEvents DelayCtrl As New GUIControls.GFPotParameter("Delay", "ms", 32, 32)
    Private WithEvents MixCtrl As New GUIControls.GFPotParameter("Mix", "", 32, 32)
    Private Loaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub LoadGFControls()
        Me.GfControlContainer1.BackColor = Color.WhiteSmoke
        Dim Rec As New Rectangle(16, 4, 60, 70)
        Me.FreqCtrl.Rect = Rec
        Rec.Offset(82, 0)
        Me.DelayCtrl.Rect = Rec
        Rec.Offset(82, 0)
        Me.MixCtrl.Rect = Rec
        Me.FreqCtrl.MinValue = DrateRix.FxFlanger.MinValues(0)
        Me.FreqCtrl.MaxValue = DrateRix.FxFlanger.MaxValues(0)
        Me.FreqCtrl.FormatString = "#0.0"
        Me.DelayCtrl.MinValue = DrateRix.FxFlanger.MinValues(1)
        Me.DelayCtrl.MaxValue = DrateRix.FxFlanger.MaxValues(1)
        Me.DelayCtrl.FormatString = "#0.0"
        Me.MixCtrl.MinValue = DrateRix.FxFlanger.MinValues(2)
        Me.MixCtrl.MaxValue = DrateRix.FxFlanger.MaxValues(2)
        Me.MixCtrl.FormatString = "#0%"
        Me.GfControlContainer1.AddControl(Me.FreqCtrl)
        Me.GfControlContainer1.AddControl(Me.DelayCtrl)
        Me.GfControlContainer1.AddControl(Me.MixCtrl)
        Me.Loaded = True
    End Sub

    Private Sub frmFlanger_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.CtrlContainer1.Controls.Add(Me.GfControlContainer1)
        Me.ScaleToDPI()
        Me.LoadGFControls()
    End Sub

    Private Sub VSTFlanger_evUpdateControls() Handles VSTFlanger.evUpdateControls
        If Me.Loaded = True Then
            Me.FreqCtrl.CurValue = Me.VSTFlanger.Program_GetDeNormalizedParamValue(0)
            Me.DelayCtrl.CurValue = Me.VSTFlanger.Program_GetDeNormalizedParamValue(1)
            Me.MixCtrl.CurValue = Me.VSTFlanger.Program_GetDeNormalizedParamValue(2)
            Me.GfControlContainer1.Refresh()
        End If
    End Sub

    Private Sub Freq_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles FreqCtrl.ValueChanged
        Me.VSTFlanger.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub

    Private Sub Delay_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayCtrl.ValueChanged
        Me.VSTFlanger.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub

    Private Sub Mix_RClick(ByVal Sender As Object) Handles MixCtrl.RClick

    End Sub

    Private Sub Mix_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles MixCtrl.ValueChanged
        Me.VSTFlanger.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub
End Class
