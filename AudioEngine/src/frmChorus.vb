''' <summary>
''' Editor form for FxChorus that builds three rotary controls for the chorus's three parameters,
''' Freq, Delay and Mix. Moving a control sends its real value to the effect through
''' Program_SetDeNormalizedParameter with the matching index, and the effect's evUpdateControls
''' event reads the values back into the controls. The Loaded flag keeps those updates out until the
''' Load handler has built the controls.
''' </summary>
Public Class frmChorus
  Inherits AudioEngine.frmVSTHolder

  Public WithEvents VSTChorus As AudioEngine.DrateRix.FxChorus

  Private WithEvents FreqCtrl As New GUIControls.GFPotParameter("Freq", "Hz", 32, 32)
  Private WithEvents DelayCtrl As New GUIControls.GFPotParameter("Delay", "ms", 32, 32)
  Private WithEvents MixCtrl As New GUIControls.GFPotParameter("Mix", "", 32, 32)

  ''' <summary>
  ''' Sizes each control's range from the effect's shared MinValues/MaxValues at the same index used
  ''' by the value handlers.
  ''' </summary>
  Private Sub LoadGFControls()
    GfControlContainer1.BackColor = Color.WhiteSmoke

    Dim r As New Rectangle(16, 4, 60, 70)
    FreqCtrl.Rect = r

    ' Each control sits 82 pixels right of the previous one, so they start at x = 16, 98 and 180.
    r.Offset(82, 0)
    DelayCtrl.Rect = r

    r.Offset(82, 0)
    MixCtrl.Rect = r


    FreqCtrl.MinValue = DrateRix.FxChorus.MinValues(0)
    FreqCtrl.MaxValue = DrateRix.FxChorus.MaxValues(0)
    FreqCtrl.FormatString = "#0.0"

    DelayCtrl.MinValue = DrateRix.FxChorus.MinValues(1)
    DelayCtrl.MaxValue = DrateRix.FxChorus.MaxValues(1)
    DelayCtrl.FormatString = "#0.0"

    MixCtrl.MinValue = DrateRix.FxChorus.MinValues(2)
    MixCtrl.MaxValue = DrateRix.FxChorus.MaxValues(2)
    MixCtrl.FormatString = "#0%"

    GfControlContainer1.AddControl(FreqCtrl)
    GfControlContainer1.AddControl(DelayCtrl)
    GfControlContainer1.AddControl(MixCtrl)

    Loaded = True
  End Sub

  Private Loaded As Boolean

  Private Sub frmChorus_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ' The container is added and scaled before LoadGFControls runs, so the controls are placed
    ' into an already scaled container.
    CtrlContainer1.Controls.Add(GfControlContainer1)
    ScaleToDPI()
    LoadGFControls()
  End Sub

  Private Sub VSTChorus_evUpdateControls() Handles VSTChorus.evUpdateControls
    If Loaded Then
      FreqCtrl.CurValue = VSTChorus.Program_GetDeNormalizedParamValue(0)
      DelayCtrl.CurValue = VSTChorus.Program_GetDeNormalizedParamValue(1)
      MixCtrl.CurValue = VSTChorus.Program_GetDeNormalizedParamValue(2)
      GfControlContainer1.Refresh()
    End If
  End Sub

  Private Sub Freq_ValueChanged(Sender As Object, NewValue As Single) Handles FreqCtrl.ValueChanged
    VSTChorus.Program_SetDeNormalizedParameter(0, NewValue)
  End Sub

  Private Sub Delay_ValueChanged(Sender As Object, NewValue As Single) Handles DelayCtrl.ValueChanged
    VSTChorus.Program_SetDeNormalizedParameter(1, NewValue)
  End Sub


  Private Sub Mix_RClick(Sender As Object) Handles MixCtrl.RClick
  End Sub

  Private Sub Mix_ValueChanged(Sender As Object, NewValue As Single) Handles MixCtrl.ValueChanged
    VSTChorus.Program_SetDeNormalizedParameter(2, NewValue)
  End Sub

End Class
