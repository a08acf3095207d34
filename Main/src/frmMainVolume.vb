' Shows a popup volume slider that closes when either the form or the slider loses focus; the
' slider skips Close while the form is being disposed. Scroll and ValueChanged both divide the
' slider value by 100 (75 becomes 0.75), store it as the engine's WDM volume factor and in the
' global settings, and then refresh the main form's volume button.
Partial Public Class frmMainVolume

    Private Sub frmMainVolume_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        Me.Close()
    End Sub

    Private Sub TrackBar1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.LostFocus
        ' On Mono the slider also loses focus while the closing popup is disposed.
        If Not Me.Disposing Then Me.Close()
    End Sub

    Private Sub TrackBar1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        AudioEngine.AE_WDM.WDM_VolumeFactor = TrackBar1.Value / 100.0#
        GlobalSettings.Engine.WDM.Volume = AudioEngine.AE_WDM.WDM_VolumeFactor
        frmMainObj.UpdateVolumeButton()
    End Sub

    Private Sub TrackBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.ValueChanged
        AudioEngine.AE_WDM.WDM_VolumeFactor = TrackBar1.Value / 100.0#
        GlobalSettings.Engine.WDM.Volume = AudioEngine.AE_WDM.WDM_VolumeFactor
        frmMainObj.UpdateVolumeButton()
    End Sub

End Class
