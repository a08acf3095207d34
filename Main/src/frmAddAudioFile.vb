''' <summary>
''' Asks where an audio file goes on its track: at the end of the project, or at a time typed as
''' minutes and seconds, and whether the events after that point move to make room.
''' </summary>
Public Class frmAddAudioFile

    Public Project As ProjectClass
    Public File As String = ""

    ''' <summary>
    ''' Beat position. The caller sets the start (the cursor) and reads the chosen position back
    ''' after OK.
    ''' </summary>
    Public CurPosition As Double

    Private Sub frmAddAudioFile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblFile.Text = IO.Path.GetFileName(File)
        lblLength.Text = ""
        If File <> "" Then
            Dim Info As New AudioEngine.AudioFileInfo(File)
            If Info.Valid Then lblLength.Text = "Length: " & GetMinutesSecsCaption(Info.FileLengthSecs, False, False)
        End If
        If Project IsNot Nothing Then txtPosition.Text = GetMinutesSecsCaption(pvBeatsToSecs(CurPosition), False, True)
        CheckBox1_CheckedChanged(Nothing, Nothing)
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        txtPosition.Enabled = Not CheckBox1.Checked
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If CheckBox1.Checked Then
            CurPosition = Project.Util.GetProjectLength
        Else
            Dim Secs As Double
            Try
                Secs = TextToSecs(txtPosition.Text)
            Catch ex As Exception
                Secs = -1
            End Try
            If Secs < 0 Then
                MsgBox("Invalid position", MsgBoxStyle.Exclamation, "Add audio file")
                Exit Sub
            End If
            CurPosition = pvSecsToBeats(Secs)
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
