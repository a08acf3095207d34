' Builds an editor panel for an amp-simulation effect with five knobs and two toggle buttons, and
' keeps it in step with the effect in both directions. On load the control container is attached
' and scaled. The controls are then placed, given ranges from the effect's per-index MinValues and
' MaxValues tables, and registered, with Loaded set last. Knob changes write de-normalized values
' to parameters 0 to 4, and the buttons flip parameters 6 and 5 between 0 and 1. The effect's
' evUpdateControls event pushes current values back into the panel once Loaded is true. Every
' handler dereferences VSTAmpSim, so it must be assigned before any control event fires.
Imports AudioEngine.DrateRix
Imports GUIControls

Partial Public Class frmAmpSim

  Public WithEvents VSTAmpSim As FxAmpSim

  Private WithEvents GainCtrl As New GFPotParameter("Gain", "", 32, 32)
  Private WithEvents BassCtrl As New GFPotParameter("Bass", "", 32, 32)
  Private WithEvents MiddleCtrl As New GFPotParameter("Middle", "", 32, 32)
  Private WithEvents TrebleCtrl As New GFPotParameter("Treble", "", 32, 32)
  Private WithEvents MasterCtrl As New GFPotParameter("Master", "dB", 32, 32)

  Private WithEvents CleanButton As New GUIControls.GFButton("Clean", "Clean channel")
  Private WithEvents BoostButton As New GUIControls.GFButton("Boost", "Solo boost")

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub LoadGFControls()

    Me.GfControlContainer1.BackColor = System.Drawing.Color.WhiteSmoke

    ' One rectangle is shifted along a single row: Gain at x=16, Bass 86, Middle 146, Treble 206,
    ' Master 286, then the button column at 356.
    Dim ControlRect As New Rectangle(16, 4, 60, 70)
    Me.GainCtrl.Rect = ControlRect
    ControlRect.Offset(70, 0)
    Me.BassCtrl.Rect = ControlRect
    ControlRect.Offset(60, 0)
    Me.MiddleCtrl.Rect = ControlRect
    ControlRect.Offset(60, 0)
    Me.TrebleCtrl.Rect = ControlRect

    ControlRect.Offset(80, 0)
    Me.MasterCtrl.Rect = ControlRect
    ControlRect.Offset(70, 0)

    ' Both buttons share the 356 column and are 24 high. Clean sits at y=4 and Boost 50 pixels
    ' lower at y=54.
    ControlRect.Height = 24
    Me.CleanButton.Rect = ControlRect
    ControlRect.Offset(0, 50)
    Me.BoostButton.Rect = ControlRect

    ' The index into MinValues and MaxValues must match the parameter index used in the handlers
    ' below, so reordering one means reordering the other.
    GainCtrl.MinValue = FxAmpSim.MinValues(0)
    GainCtrl.MaxValue = FxAmpSim.MaxValues(0)
    GainCtrl.FormatString = "#0 %"

    BassCtrl.MinValue = FxAmpSim.MinValues(1)
    BassCtrl.MaxValue = FxAmpSim.MaxValues(1)
    BassCtrl.ValueDisplayMultiplier = 10
    BassCtrl.FormatString = "0.0"

    MiddleCtrl.MinValue = FxAmpSim.MinValues(2)
    MiddleCtrl.MaxValue = FxAmpSim.MaxValues(2)
    MiddleCtrl.ValueDisplayMultiplier = 10
    MiddleCtrl.FormatString = "0.0"

    TrebleCtrl.MinValue = FxAmpSim.MinValues(3)
    TrebleCtrl.MaxValue = FxAmpSim.MaxValues(3)
    TrebleCtrl.ValueDisplayMultiplier = 10
    TrebleCtrl.FormatString = "0.0"

    MasterCtrl.MinValue = FxAmpSim.MinValues(4)
    MasterCtrl.MaxValue = FxAmpSim.MaxValues(4)
    ' Master keeps the one-decimal format but uses multiplier 1, unlike the tone knobs' multiplier
    ' of 10.
    MasterCtrl.ValueDisplayMultiplier = 1
    MasterCtrl.FormatString = "0.0"

    Me.GfControlContainer1.AddControl(GainCtrl)
    Me.GfControlContainer1.AddControl(BassCtrl)
    Me.GfControlContainer1.AddControl(MiddleCtrl)
    Me.GfControlContainer1.AddControl(TrebleCtrl)
    Me.GfControlContainer1.AddControl(MasterCtrl)

    Me.GfControlContainer1.AddControl(CleanButton)
    Me.GfControlContainer1.AddControl(BoostButton)

    ' This is set only after every control is configured and added, so earlier evUpdateControls
    ' events are ignored rather than touching half-built controls.
    Loaded = True

  End Sub

  Private Sub frmAmpSim_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    CtrlContainer1.Controls.Add(Me.GfControlContainer1)

    ' Scaling runs before LoadGFControls, so the fixed pixel rectangles above are applied after
    ' the DPI step.
    ScaleToDPI()
    LoadGFControls()

  End Sub

  Private Loaded As Boolean
  ''' <summary>
  ''' Knobs read de-normalized values to match their ranges. The buttons read raw values 6 and 5
  ''' against a 0.5 threshold, so 0.7 highlights and exactly 0.5 shows normal.
  ''' </summary>
  Private Sub VSTAmpSim_evUpdateControls() Handles VSTAmpSim.evUpdateControls

    If Loaded Then

      GainCtrl.CurValue = VSTAmpSim.Program_GetDeNormalizedParamValue(0)
      BassCtrl.CurValue = VSTAmpSim.Program_GetDeNormalizedParamValue(1)
      MiddleCtrl.CurValue = VSTAmpSim.Program_GetDeNormalizedParamValue(2)
      TrebleCtrl.CurValue = VSTAmpSim.Program_GetDeNormalizedParamValue(3)
      MasterCtrl.CurValue = VSTAmpSim.Program_GetDeNormalizedParamValue(4)

      If (VSTAmpSim.Program_GetParameter(6) > 0.5) Then
        CleanButton.SetColor(GFButton.GFButtonColor.Highlight)
      Else
        CleanButton.SetColor(GFButton.GFButtonColor.Normal)
      End If
      If (VSTAmpSim.Program_GetParameter(5) > 0.5) Then
        BoostButton.SetColor(GFButton.GFButtonColor.Highlight)
      Else
        BoostButton.SetColor(GFButton.GFButtonColor.Normal)
      End If

      ' One repaint after all seven controls are updated.
      GfControlContainer1.Refresh()

    End If

  End Sub

  Private Sub GainCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles GainCtrl.ValueChanged
    ' The value goes straight to the effect. Any limiting comes from the knob's MinValue and
    ' MaxValue, not from this handler.
    VSTAmpSim.Program_SetDeNormalizedParameter(0, NewValue)

  End Sub

  Private Sub BassCtrl_RClick(ByVal Sender As Object) Handles BassCtrl.RClick
    ' Right-click resets Bass to 0.5. The knob does not move here and follows only when
    ' evUpdateControls runs.
    VSTAmpSim.Program_SetDeNormalizedParameter(1, 0.5)
  End Sub
  Private Sub BassCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles BassCtrl.ValueChanged
    VSTAmpSim.Program_SetDeNormalizedParameter(1, NewValue)
  End Sub

  Private Sub MiddleCtrl_RClick(ByVal Sender As Object) Handles MiddleCtrl.RClick
    VSTAmpSim.Program_SetDeNormalizedParameter(2, 0.5)
  End Sub
  Private Sub MiddleCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles MiddleCtrl.ValueChanged
    VSTAmpSim.Program_SetDeNormalizedParameter(2, NewValue)
  End Sub

  Private Sub TrebleCtrl_RClick(ByVal Sender As Object) Handles TrebleCtrl.RClick
    VSTAmpSim.Program_SetDeNormalizedParameter(3, 0.5)
  End Sub
  Private Sub TrebleCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles TrebleCtrl.ValueChanged
    VSTAmpSim.Program_SetDeNormalizedParameter(3, NewValue)
  End Sub

  Private Sub MasterCtrl_RClick(ByVal Sender As Object) Handles MasterCtrl.RClick
    ' Master's right-click reset is 0 rather than the 0.5 used by the tone knobs.
    VSTAmpSim.Program_SetDeNormalizedParameter(4, 0)
  End Sub
  Private Sub MasterCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles MasterCtrl.ValueChanged
    VSTAmpSim.Program_SetDeNormalizedParameter(4, NewValue)
  End Sub

  Private Sub CleanButton_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles CleanButton.Click
    ' This toggles the value: below 0.5 it becomes 1, otherwise 0, so exactly 0.5 turns off,
    ' matching the display threshold. The button colour changes only on the next evUpdateControls.
    If VSTAmpSim.Program_GetParameter(6) < 0.5 Then
      VSTAmpSim.Program_SetParameter(6, 1)
    Else
      VSTAmpSim.Program_SetParameter(6, 0)
    End If

  End Sub
  Private Sub BoostButton_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles BoostButton.Click

    ' Same toggle for boost on parameter 5.
    If VSTAmpSim.Program_GetParameter(5) < 0.5 Then
      VSTAmpSim.Program_SetParameter(5, 1)
    Else
      VSTAmpSim.Program_SetParameter(5, 0)
    End If

  End Sub

End Class
