''' <summary>
''' Selects everything between two times, typed as minutes and seconds. In brush mode the range
''' becomes every channel's brush area instead.
''' </summary>
Public Class frmSelectFrom

    Public Project As ProjectClass
    Public TrackEditor As frmTrackEditor

    ''' <summary>
    ''' Selects the audio and MIDI events that lie wholly between StartBeatN and EndBeatN on every
    ''' channel, and clears the selection of the events outside. The caller redraws.
    ''' </summary>
    Public Shared Sub SelectArea(ByVal Project As ProjectClass, ByVal StartBeatN As Double, ByVal EndBeatN As Double)
        For Each OBJ As Object In Project.Channels
            If TypeOf OBJ Is AudioChannel Then
                Project.Edit.Events.SelectEvents(CType(OBJ, AudioChannel).ID, StartBeatN, EndBeatN, True)
            ElseIf TypeOf OBJ Is MidiChannel Then
                For Each ev As AudioEngine.MidiEvent In CType(OBJ, MidiChannel).AudioEngineEvents.MidiEvents
                    ev.Selected = (ev.BeatN >= StartBeatN AndAlso ev.BeatN + ev.Length <= EndBeatN)
                Next
            End If
        Next
    End Sub

    Private Sub frmSelectFrom_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The range starts at the cursor and ends at the end of the project.
        txtFrom.Text = GetMinutesSecsCaption(Project.Cursor.PositionSECS, False, True)
        txtTo.Text = GetMinutesSecsCaption(pvBeatsToSecs(Project.Util.GetProjectLength), False, True)
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim FromSecs, ToSecs As Double
        Try
            FromSecs = TextToSecs(txtFrom.Text)
            ToSecs = TextToSecs(txtTo.Text)
        Catch ex As Exception
            ' TextToSecs throws on text that is not a number, such as "1a:30".
            FromSecs = -1
        End Try

        If FromSecs < 0 OrElse ToSecs <= FromSecs Then
            MsgBox("Invalid range", MsgBoxStyle.Exclamation, "Select from/to")
            Exit Sub
        End If

        Dim StartBeatN As Double = pvSecsToBeats(FromSecs)
        Dim EndBeatN As Double = pvSecsToBeats(ToSecs)

        If TrackEditor IsNot Nothing AndAlso TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush Then
            TrackEditor.SetAllChannelsBrushArea(StartBeatN, EndBeatN)
        Else
            SelectArea(Project, StartBeatN, EndBeatN)
            Project.RaiseEvent_UpdateEventsView(Me, -1)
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
