''' <summary>
''' Small tool window that picks a clip gain in dB for the selected events. OK reports the gain
''' through GainChanged and closes; Cancel closes without a report.
''' </summary>
Public Class frmGainSelect

    Public Event GainChanged(ByVal newGain As Double)

    ''' <summary>
    ''' The slider counts half dB steps, so -32 to 12 covers the -16 to +6 dB that SetEventGain
    ''' accepts.
    ''' </summary>
    Public ReadOnly Property Gain() As Double
        Get
            Return TrackBar1.Value / 2.0#
        End Get
    End Property

    Private Sub frmGainSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TrackBar1_ValueChanged(Nothing, Nothing)
    End Sub

    Private Sub TrackBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.ValueChanged
        If TrackBar1.Value = 0 Then
            lblGain.Text = "None"
        Else
            lblGain.Text = Format(Gain, "#0.0") & " dB"
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        RaiseEvent GainChanged(Gain)
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

End Class
