''' <summary>
''' Shows and edits one audio event: title, start time, gain and fade lengths. The caller locks the
''' event list and records the undo state; OK applies the changes through Project.Edit.Events.
''' </summary>
Public Class frmWaveEventProperties

    Public Project As ProjectClass
    Public wEvent As AudioEngine.WaveEventClass

    ' The fades as first shown. Only a fade that the user changed is written back, so rounding to
    ' hundredths of a second never alters an untouched fade.
    Private LoadedFadeIn, LoadedFadeOut As Decimal

    Private Sub frmWaveEventProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim StartSecs As Double = pvBeatsToSecs(wEvent.BeatPos)
        Dim EndBeatN As Double = wEvent.GetEndBeatN(Project.AudioEngine.MidiClock, 0)
        Dim EndSecs As Double = pvBeatsToSecs(EndBeatN)

        txtTitle.Text = wEvent.Title
        lblFile.Text = wEvent.FilePath
        txtPosition.Text = GetMinutesSecsCaption(StartSecs, False, True)
        lblLength.Text = GetMinutesSecsCaption(EndSecs - StartSecs, False, True)
        numGain.Value = CDec(FixBound(wEvent.Gain, CDbl(numGain.Minimum), CDbl(numGain.Maximum)))
        ' Fades are kept in beats and shown in seconds from the event's edges.
        LoadedFadeIn = CDec(FixBound(Math.Round(pvBeatsToSecs(wEvent.BeatPos + wEvent.FadeIN_LengthBeats) - StartSecs, 2), 0, CDbl(numFadeIn.Maximum)))
        LoadedFadeOut = CDec(FixBound(Math.Round(EndSecs - pvBeatsToSecs(EndBeatN - wEvent.FadeOUT_LengthBeats), 2), 0, CDbl(numFadeOut.Maximum)))
        numFadeIn.Value = LoadedFadeIn
        numFadeOut.Value = LoadedFadeOut
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim NewStartSecs As Double
        Try
            NewStartSecs = TextToSecs(txtPosition.Text)
        Catch ex As Exception
            NewStartSecs = -1
        End Try
        If NewStartSecs < 0 Then
            MsgBox("Invalid position", MsgBoxStyle.Exclamation, "Event properties")
            Exit Sub
        End If

        ' FindEvent fills in the event's channel, which the edit calls below use.
        Dim ChannelID As Long = 0
        Project.Util.FindEvent(wEvent.ID, ChannelID)

        wEvent.Title = txtTitle.Text

        Dim NewBeatPos As Double = pvSecsToBeats(NewStartSecs)
        If NewBeatPos <> wEvent.BeatPos Then Project.Edit.Events.MoveEvent(wEvent.ID, NewBeatPos - wEvent.BeatPos, ChannelID)

        Project.Edit.Events.SetEventGain(wEvent.ID, CDbl(numGain.Value), ChannelID)

        ' Lengths in beats are taken after the move, because the tempo may differ at the new place.
        Dim StartSecs As Double = pvBeatsToSecs(wEvent.BeatPos)
        Dim EndBeatN As Double = wEvent.GetEndBeatN(Project.AudioEngine.MidiClock, 0)
        Dim EndSecs As Double = pvBeatsToSecs(EndBeatN)
        If numFadeIn.Value <> LoadedFadeIn Then
            Project.Edit.Events.SetFadeIn(wEvent.ID, pvSecsToBeats(StartSecs + CDbl(numFadeIn.Value)) - wEvent.BeatPos, ChannelID)
        End If
        If numFadeOut.Value <> LoadedFadeOut Then
            Project.Edit.Events.SetFadeOut(wEvent.ID, EndBeatN - pvSecsToBeats(Math.Max(EndSecs - CDbl(numFadeOut.Value), 0)), ChannelID)
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Function pvBeatsToSecs(ByVal BeatN As Double) As Double
        Return Project.AudioEngine.MidiClock.GetSample_From_BeatN(BeatN, 0) / AudioEngine.AE.SampleRate
    End Function

    Private Function pvSecsToBeats(ByVal Secs As Double) As Double
        Return Project.AudioEngine.MidiClock.GetBeatN_From_Sample(CLng(Secs * AudioEngine.AE.SampleRate), 0)
    End Function

End Class
