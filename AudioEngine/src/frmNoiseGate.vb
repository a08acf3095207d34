' Editor window for the noise gate, drawn with custom controls added in code. Load adds the
' control container and builds the layout, and until that finishes the Loaded flag makes the
' gate's evUpdateControls handler ignore updates. Edits flow from each control's ValueChanged into
' Program_SetDeNormalizedParameter, and changes made on the gate come back through
' evUpdateControls. Timer1 polls the gate's reduction and level for the two LED meters.
Imports AudioEngine.FxUtil

Public Class frmNoiseGate
    Inherits frmVSTHolder

    ''' <summary>
    ''' Set by FxNoiseGate.ShowEditor when the form is created; WithEvents binds the update handler
    ''' below.
    ''' </summary>
    Public WithEvents VSTNoiseGate As DrateRix.FxNoiseGate

    Private WithEvents ThresholdCtrl As New GUIControls.GFPotParameter("Threshold", "dB", 32, 32)
    Private WithEvents ReductionCtrl As New GUIControls.GFPotParameter("Reduction", "dB", 32, 32)
    Private WithEvents AttackCtrl As New GUIControls.GFTextParameterCtrl("Attack", "ms")
    Private WithEvents ReleaseCtrl As New GUIControls.GFTextParameterCtrl("Release", "ms")
    Private LevelLedCtrl As New GUIControls.GFLedMeterCtrl
    Private ReductionLedCtrl As New GUIControls.GFLedMeterCtrl
    Private lblLevel As New GUIControls.GFLabel("Level", ContentAlignment.TopLeft)
    Private lblReduction As New GUIControls.GFLabel("Reduction", ContentAlignment.TopLeft)

    ''' <summary>
    ''' Set at the end of LoadGFControls; guards the update handler against controls that are not
    ''' yet laid out.
    ''' </summary>
    Dim Loaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmNoiseGate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CtrlContainer1.Controls.Add(Me.GfControlContainer1)
        Me.ScaleToDPI()

        LoadGFControls()
    End Sub

    Private Sub LoadGFControls()
        GfControlContainer1.BackColor = Color.WhiteSmoke

        ' The two pots sit side by side 68 pixels apart, with threshold at x 4 and reduction at x
        ' 72.
        Dim R As New Rectangle(4, 4, 60, 70)
        Me.ThresholdCtrl.Rect = R
        R.Offset(68, 0)
        Me.ReductionCtrl.Rect = R

        ' Ranges come from the gate's shared tables by parameter index, so the controls use the
        ' same bounds as normalization.
        Me.ThresholdCtrl.MinValue = DrateRix.FxNoiseGate.MinValues(2)
        Me.ThresholdCtrl.MaxValue = DrateRix.FxNoiseGate.MaxValues(2)
        Me.ThresholdCtrl.FormatString = "#0.0"

        Me.ReductionCtrl.MinValue = DrateRix.FxNoiseGate.MinValues(3)
        Me.ReductionCtrl.MaxValue = DrateRix.FxNoiseGate.MaxValues(3)
        Me.ReductionCtrl.FormatString = "#0.0"

        Me.GfControlContainer1.AddControl(Me.ThresholdCtrl)
        Me.GfControlContainer1.AddControl(Me.ReductionCtrl)

        ' The text controls start 16 pixels right of the reduction pot (x 148), with release 28
        ' pixels below attack.
        R = New Rectangle(R.Right + 16, 8, 100, 20)
        Me.AttackCtrl.Rect = R
        Me.AttackCtrl.MinValue = DrateRix.FxNoiseGate.MinValues(0)
        Me.AttackCtrl.MaxValue = DrateRix.FxNoiseGate.MaxValues(0)
        R.Offset(0, 28)
        Me.ReleaseCtrl.FormatString = "#0"
        Me.ReleaseCtrl.MinValue = DrateRix.FxNoiseGate.MinValues(1)
        Me.ReleaseCtrl.MaxValue = DrateRix.FxNoiseGate.MaxValues(1)

        Me.ReleaseCtrl.Rect = R

        Me.GfControlContainer1.AddControl(Me.AttackCtrl)
        Me.GfControlContainer1.AddControl(Me.ReleaseCtrl)

        ' Each meter's label takes the strip from x 4 up to the meter's left edge, 4 pixels
        ' higher; the reduction meter sits 20 pixels below the level meter.
        R = New Rectangle(70, 100, 200, 14)
        Me.LevelLedCtrl.Rect = R
        Me.LevelLedCtrl.TotalLeds = 10
        ' The level meter spans -36 to 0 dB; its lower end matches the lowest threshold.
        Me.LevelLedCtrl.MinValue = -36
        Me.LevelLedCtrl.MaxValue = 0
        Me.LevelLedCtrl.CurValue = 0
        Me.LevelLedCtrl.LightedLedPen = Pens.DarkGreen
        Me.LevelLedCtrl.LightedLedBrush = Brushes.LightGreen
        Me.lblLevel.Rect = R
        Me.lblLevel.Rect.Y -= 4
        Me.lblLevel.Rect.X = 4
        Me.lblLevel.Rect.Width = R.X
        Me.GfControlContainer1.AddControl(Me.lblLevel)
        Me.GfControlContainer1.AddControl(Me.LevelLedCtrl)

        R.Offset(0, 20)
        Me.ReductionLedCtrl.Rect = R
        Me.ReductionLedCtrl.TotalLeds = 10
        ' The reduction meter shows up to 16 dB and is drawn right to left.
        Me.ReductionLedCtrl.MaxValue = 16
        Me.ReductionLedCtrl.CurValue = 0
        Me.ReductionLedCtrl.LeftToRight = False

        Me.lblReduction.Rect = R
        Me.lblReduction.Rect.Y -= 4
        Me.lblReduction.Rect.X = 4
        Me.lblReduction.Rect.Width = R.X
        Me.GfControlContainer1.AddControl(Me.lblReduction)
        Me.GfControlContainer1.AddControl(Me.ReductionLedCtrl)

        Me.Loaded = True

    End Sub

    Private Sub VSTNoiseGate_evUpdateControls() Handles VSTNoiseGate.evUpdateControls
        ' Events raised before Load has laid out the controls are dropped.
        If Not Me.Loaded Then Exit Sub

        ' Values are read back in engineering units, since the controls hold ms and dB.
        AttackCtrl.CurValue = Me.VSTNoiseGate.Program_GetDeNormalizedParamValue(0)
        ReleaseCtrl.CurValue = Me.VSTNoiseGate.Program_GetDeNormalizedParamValue(1)
        ThresholdCtrl.CurValue = Me.VSTNoiseGate.Program_GetDeNormalizedParamValue(2)
        ReductionCtrl.CurValue = Me.VSTNoiseGate.Program_GetDeNormalizedParamValue(3)

        GfControlContainer1.Refresh()
    End Sub

    Private Sub AttackCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles AttackCtrl.ValueChanged
        Me.VSTNoiseGate.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub
    Private Sub ReleaseCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles ReleaseCtrl.ValueChanged
        Me.VSTNoiseGate.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub
    Private Sub ThresholdCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles ThresholdCtrl.ValueChanged
        Me.VSTNoiseGate.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub
    Private Sub ReductionCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles ReductionCtrl.ValueChanged
        Me.VSTNoiseGate.Program_SetDeNormalizedParameter(3, NewValue)
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Not Me.VSTNoiseGate Is Nothing Then
            ' The reduction in dB is made positive and rounded by CInt (9.6 becomes 10), then
            ' passed through Util.FixBound with 0 and the meter's maximum.
            Dim CurReduction As Double = Math.Abs(Me.VSTNoiseGate.CurReduction_dB)
            Me.ReductionLedCtrl.CurValue = Util.FixBound(CInt(CurReduction), 0, CInt(Me.ReductionLedCtrl.MaxValue))
            Me.ReductionLedCtrl.Redraw()

            ' At each tick the meter shows the average of the most recently processed block.
            Dim lvl As Double = Me.VSTNoiseGate.Avg_dB
            Me.LevelLedCtrl.CurValue = lvl
            Me.LevelLedCtrl.Redraw()
        End If
    End Sub
End Class
