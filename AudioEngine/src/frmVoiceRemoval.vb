' Editor form for the voice-removal effect, showing a single "Removal" parameter control. On load
' it adds the control container, scales to DPI, and builds the control with a 0..1 range, which
' the "%" format shows as 0–100 %. It then sets Loaded. The effect's evUpdateControls copies
' parameter 0 into the control only once Loaded is set, and control changes write parameter 0 back
' through Program_SetParameter.
Partial Public Class frmVoiceRemoval
    Inherits AudioEngine.frmVSTHolder

    Public WithEvents VSTVoiceRemoval As AudioEngine.DrateRix.FxVoiceRemoval
    Dim Loaded As Boolean
    Private WithEvents RemovalCtrl As New GUIControls.GFPotParameter("Removal", "", 32, 32)

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub LoadGFControls()
        GfControlContainer1.BackColor = Color.WhiteSmoke


        Dim R As New Rectangle(16, 4, 60, 70)
        RemovalCtrl.Rect = R

        R.Offset(82, 0)

        RemovalCtrl.MinValue = 0
        RemovalCtrl.MaxValue = 1
        RemovalCtrl.FormatString = "#0 %"
        GfControlContainer1.AddControl(RemovalCtrl)
        Loaded = True
    End Sub

    Private Sub frmVoiceRemoval_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CtrlContainer1.Controls.Add(GfControlContainer1)
        ScaleToDPI()
        LoadGFControls()
    End Sub

    Private Sub VSTVoiceRemoval_evUpdateControls() Handles VSTVoiceRemoval.evUpdateControls
        If Loaded = True Then
            RemovalCtrl.CurValue = VSTVoiceRemoval.Program_GetParamValue(0)
            GfControlContainer1.Refresh()
        End If
    End Sub

    Private Sub RemovalCtrl_ValueChanged(ByVal Sender As System.Object, ByVal NewValue As System.Single) Handles RemovalCtrl.ValueChanged
        VSTVoiceRemoval.Program_SetParameter(0, NewValue)
    End Sub
End Class
