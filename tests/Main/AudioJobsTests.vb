Imports System.Reflection
Imports System.Threading
Imports AudioEngine
Imports Main

''' <summary>
''' Jobs 4 to 6 of the main window: audio files onto a track (drop, music library, the grid menu's
''' insert), playback with the cursor, label and meters, and recording in each mode.
''' </summary>
<Collection(MainWindowFixture.Name)>
Public Class AudioJobsTests

    Private ReadOnly W As MainWindowFixture
    Private P As ProjectClass

    ''' <summary>Each test gets a new project (audio, music and main channel), as the start menu makes it.</summary>
    Public Sub New(ByVal W As MainWindowFixture)
        Me.W = W
        W.Reset()
        P = W.NewProject("Jobs")
    End Sub

    Private Function Row(ByVal ChannelID As Long) As Object
        Dim Rows As IEnumerable = MainWindowFixture.Field(Of IEnumerable)(W.Frm.TrackEditor, "Channels")
        Return Rows.Cast(Of Object)().First(Function(x) CLng(x.ID) = ChannelID)
    End Function

    Private Function Titles(ByVal Chn As Main.AudioChannel) As String()
        Return Chn.AudioEngineEvents.EventsList.OrderBy(Function(e) e.BeatPos).Select(Function(e) e.Title & "@" & Math.Round(e.BeatPos, 2)).ToArray()
    End Function

    <Fact>
    Public Sub DropOnTrack_AddsEventWithWaveform_FileCopiedIntoProject()
        Dim Chn As Main.AudioChannel = P.AudioChannels(0)
        W.Run(Sub()
                  Dim TE As frmTrackEditor = W.Frm.TrackEditor
                  Dim R As Rectangle = CType(Row(Chn.ID).TrackEventsCtrl, GUIControls.GFControlClass).Rect
                  ' 40 pixels into the strip: beat 2 at the editor's 20 pixels a beat.
                  Dim Pt As Point = TE.PointToScreen(New Point(R.X + 40, R.Y + MainWindowFixture.Field(Of Control)(TE, "PanelContainer").Top + 5))
                  Dim Args As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {W.Tone}), 0, Pt.X, Pt.Y, DragDropEffects.Copy, DragDropEffects.None)
                  Dim Container As Control = MainWindowFixture.Field(Of Control)(TE, "GfControlContainer1")
                  For Each Name As String In {"OnDragEnter", "OnDragOver", "OnDragDrop"}
                      GetType(Control).GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Container, New Object() {Args})
                  Next
              End Sub)

        Assert.Equal(New String() {"tone@2"}, Titles(Chn))
        Dim Copy As String = Chn.AudioEngineEvents.EventsList(0).FilePath.Replace("\", "/")
        Assert.Equal(Path.Combine(P.Paths.MainPath, "Audio").Replace("\", "/"), Path.GetDirectoryName(Copy))
        Assert.True(File.Exists(Copy))
        ' The strip draws the event from the copy's waveform snapshot, kept in the project's cache.
        Dim Wave As GFWaveformCtrl = CType(Row(Chn.ID).TrackEventsCtrl, GFTrackEventsCtrlParentClass).GetChildControls().OfType(Of GFWaveformCtrl)().Single()
        Assert.NotNull(Wave.Snapshot)
        Assert.Equal(2, Wave.Snapshot.Channels)
        Assert.True(File.Exists(Wave.Snapshot.SnapshotPath & ".dat"))
        W.Run(Sub() P.Undo.DoUndo())
        Assert.Empty(Titles(Chn))
    End Sub

    <Fact>
    Public Sub MusicLibrary_AddsTheChosenFileToTheMusicChannel()
        Dim Music As Main.AudioChannel = P.AudioChannels.First(Function(c) c.IsMusicChannel)
        Dim Proposed As String = Nothing
        W.Answer = Sub(F As Form)
                       Select Case F.GetType().Name
                           Case "frmAudioLibrary"
                               ' As after Configuration adds a library folder: the library scans again.
                               Dim Library As frmAudioLibrary = CType(F, frmAudioLibrary)
                               Library.pvAudioLibrary.ScanDirs.Add(W.Folder)
                               Library.pvAudioLibrary.ScanCompleted = False
                               Library.pvAudioLibrary.ScanNewFiles(False)
                               Library.pvAudioLibrary.ScanDirs.Remove(W.Folder)
                               Library.UpdateFileListView(W.Folder)
                               Dim List As ListView = CType(F.Controls.Find("ListView1", True)(0), ListView)
                               List.Items.Cast(Of ListViewItem)().First(Function(x) CStr(x.Tag) = W.Tone).Selected = True
                               CType(F.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                           Case "frmAddAudioFile"
                               Proposed = F.Controls.Find("txtPosition", True)(0).Text
                               ' Not at the project's end, but at the time typed.
                               CType(F.Controls.Find("CheckBox1", True)(0), CheckBox).Checked = False
                               F.Controls.Find("txtPosition", True)(0).Text = "00:03"
                               CType(F.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                       End Select
                   End Sub
        W.Run(Sub()
                  Music.Selected = True
                  P.Cursor.SetPosition(59.6)
              End Sub)
        W.Handler("btnChnTAB_AddMusicFile_Click")
        ' The dialog proposes the cursor's time, just short of a minute.
        Assert.Equal("00:59.600", Proposed)
        ' At 60 beats a minute, 3 seconds is beat 3.
        Assert.Equal(New String() {"tone@3"}, Titles(Music))
        Assert.True(File.Exists(Path.Combine(P.Paths.MainPath, "Audio", "tone.wav")))
    End Sub

    <Fact>
    Public Sub InsertWithMove_ShiftsLaterEventsByTheFileLength()
        ' The end of the grid menu's and the library's insert, with "move the events after it" ticked.
        Dim Chn As Main.AudioChannel = P.AudioChannels(0)
        Dim Music As Main.AudioChannel = P.AudioChannels(1)
        W.Run(Sub()
                  W.Frm.pvAddAudioFile(New AudioFileInfo(W.Tone), Chn, 1, False)
                  W.Frm.pvAddAudioFile(New AudioFileInfo(W.Tone), Chn, 5, False)
                  W.Frm.pvAddAudioFile(New AudioFileInfo(W.Tone), Music, 4, True)
              End Sub)
        ' The 2-second file at beat 4 moves the event at 5 to 7; the one at 1 stays.
        Assert.Equal(New String() {"tone@1", "tone@7"}, Titles(Chn))
        Assert.Equal(New String() {"tone@4"}, Titles(Music))
        W.Run(Sub() P.Undo.DoUndo())
        Assert.Equal(New String() {"tone@1", "tone@5"}, Titles(Chn))
        Assert.Empty(Titles(Music))
    End Sub

    Private Function PositionLabel() As String
        Return MainWindowFixture.Field(Of ToolStripLabel)(W.Frm, "lblPosition").Text
    End Function

    Private Function MeterLeft(ByVal ChannelID As Long) As Double
        Return MainWindowFixture.Field(Of Double)(MainWindowFixture.Field(Of Object)(Row(ChannelID).AudioController, "VUMeter"), "LeftValue")
    End Function

    <Fact>
    Public Sub Play_CursorLabelAndMetersMove_StopsAtTheProjectsEnd()
        Dim Chn As Main.AudioChannel = P.AudioChannels(0)
        W.Run(Sub() W.Frm.pvAddAudioFile(New AudioFileInfo(W.Tone), Chn, 0, False))
        W.Run(Sub() W.Frm.btnStart_Click(Nothing, Nothing))
        Assert.True(W.WaitFor(Function() P.Cursor.Position >= 1, 3000))
        ' The stand-in device takes the data at the real rate: about one beat a second at 60 BPM.
        Assert.InRange(P.Cursor.Position, 1, 1.5)
        Assert.True(W.WaitFor(Function() PositionLabel().StartsWith("00:01"), 2000))
        Assert.True(W.WaitFor(Function() MeterLeft(Chn.ID) > -20, 2000))
        ' The 2-beat project stops a beat after its end, and the cursor jumps back to the start.
        Assert.True(W.WaitFor(Function() Not P.IsPlaying, 6000))
        Assert.Equal(0, P.Cursor.Position)
        Assert.True(W.WaitFor(Function() MeterLeft(Chn.ID) < -60, 2000))
    End Sub

    <Fact>
    Public Sub PauseHoldsThePosition_SeekMovesIt_StopJumpsBack()
        ' Two tones, at beats 0 and 10: the project runs to beat 12.
        W.Run(Sub() W.Frm.pvAddAudioFile(New AudioFileInfo(W.Tone), P.AudioChannels(0), 0, False))
        W.Run(Sub() W.Frm.pvAddAudioFile(New AudioFileInfo(W.Tone), P.AudioChannels(0), 10, False))
        W.Run(Sub() W.Frm.btnStart_Click(Nothing, Nothing))
        Assert.True(W.WaitFor(Function() P.Cursor.Position >= 0.5, 3000))
        W.Handler("btnPause_Click")
        Dim Held As Double = P.Cursor.Position
        Assert.False(P.IsPlaying)
        Assert.InRange(Held, 0.5, 1)
        ' Play goes on from the held position; a seek while playing restarts from the new one.
        W.Run(Sub() W.Frm.btnStart_Click(Nothing, Nothing))
        W.Run(Sub() P.Seek(10))
        Assert.True(P.IsPlaying)
        Assert.True(W.WaitFor(Function() P.Cursor.Position > 10.2, 2000))
        W.Handler("btnStop_Click")
        Assert.False(P.IsPlaying)
        Assert.Equal(10, P.Cursor.Position, 3)
    End Sub

    ''' <summary>Arms the first channel, records Secs seconds from the cursor at beat From, and stops.</summary>
    Private Sub Record(ByVal Mode As Project_Settings.RecordModeENUM, ByVal From As Double, ByVal Secs As Integer)
        Dim Chn As Main.AudioChannel = P.AudioChannels(0)
        W.Run(Sub()
                  P.Settings.RecordMode = Mode
                  Chn.Record = True
                  P.Cursor.SetPosition(From)
                  W.Frm.btnRecord_ButtonClick(Nothing, Nothing)
              End Sub)
        Assert.True(P.IsRecording)
        Thread.Sleep(Secs * 1000)
        W.Handler("btnStop_Click")
        Assert.False(P.IsPlayingOrRecording)
    End Sub

    <Fact>
    Public Sub Record_WritesAWavInTheAudioFolder_AndAddsItsEvent()
        Dim Chn As Main.AudioChannel = P.AudioChannels(0)
        Record(Project_Settings.RecordModeENUM.Overlap, 0, 1)
        ' The record-ready channel's device input is open (the host allows CanEnableInput).
        Assert.True(Chn.AudioEngineChannel.Inputs.OfType(Of DeviceInput)().Single().Enabled)
        Dim Take As WaveEventClass = Chn.AudioEngineEvents.EventsList.Single()
        Assert.Equal("Record 1", Take.Title)
        Dim TakeFile As String = Take.FilePath.Replace("\", "/")
        Assert.Equal(Path.Combine(P.Paths.MainPath, "Audio").Replace("\", "/"), Path.GetDirectoryName(TakeFile))
        Assert.StartsWith("Channel 1 - Rec 1 ", Path.GetFileName(TakeFile))
        Dim Info As New AudioFileInfo(Take.FilePath)
        Assert.True(Info.Valid)
        Assert.InRange(Info.FileLengthSecs, 0.5, 1.5)
        W.Run(Sub() P.Undo.DoUndo())
        Assert.Empty(Chn.AudioEngineEvents.EventsList)
    End Sub

    <Fact>
    Public Sub Record_BesideFilesOfTheTakesName_OverwritesNone()
        ' The take's name, and the same with "(2)", are already in the audio folder.
        Dim T As DateTime = Date.Now
        Dim Name As String = Path.Combine(P.Paths.MainPath, "Audio", "Channel 1 - Rec 1 " & T.Year & "-" & T.Month & "-" & T.Day & " " & T.ToString("HHmm")).Replace("\", "/")
        File.WriteAllText(Name & ".wav", "kept")
        File.WriteAllText(Name & "(2).wav", "kept")
        Record(Project_Settings.RecordModeENUM.Overlap, 0, 1)
        Assert.Equal("kept", File.ReadAllText(Name & "(2).wav"))
    End Sub

    <Fact>
    Public Sub PunchIn_ClearsWhatLiesUnderTheTake_OverlapKeepsIt()
        Dim Chn As Main.AudioChannel = P.AudioChannels(0)
        W.Run(Sub() W.Frm.pvAddAudioFile(New AudioFileInfo(W.Tone), Chn, 0.5, False))
        Record(Project_Settings.RecordModeENUM.Overlap, 0, 1)
        Assert.Equal(New String() {"Record 1@0", "tone@0.5"}, Titles(Chn))
        Record(Project_Settings.RecordModeENUM.PunchIn, 0, 1)
        ' The take covers beats 0 to about 1: what lay there is cut away, the rest of the tone stays.
        Dim After As String() = Titles(Chn)
        Assert.Equal("Record 2@0", After(0))
        Assert.DoesNotContain("Record 1@0", After)
        Assert.DoesNotContain("tone@0.5", After)
        Assert.Contains(After, Function(t) t.StartsWith("tone@"))
    End Sub

    <Fact>
    Public Sub PunchIn_AMuteDuringPlayback_LeavesTheArmedChannelSounding()
        Dim Chn As Main.AudioChannel = P.AudioChannels(0)
        W.Run(Sub()
                  P.Settings.RecordMode = Project_Settings.RecordModeENUM.PunchIn
                  Chn.Record = True
                  W.Frm.btnStart_Click(Nothing, Nothing)
                  P.AudioChannels(1).Mute = True
                  Assert.True(P.IsPlaying)
                  Assert.False(Chn.AudioEngineChannel.Muted)
              End Sub)
        W.Handler("btnStop_Click")
    End Sub

    <Fact>
    Public Sub SecondTakeWhilePlaying_AfterTheRowWasHiddenAndShown()
        Dim Chn As Main.AudioChannel = P.AudioChannels(0)
        W.Run(Sub() W.Frm.pvAddAudioFile(New AudioFileInfo(W.Tone), P.AudioChannels(1), 10, False))
        W.Run(Sub()
                  Chn.Record = True
                  W.Frm.btnStart_Click(Nothing, Nothing)
                  W.Frm.btnRecord_ButtonClick(Nothing, Nothing)
              End Sub)
        Thread.Sleep(500)
        ' The take stops while playback goes on; the channel's row is made anew before the next take.
        W.Run(Sub()
                  P.StopRecording()
                  Chn.Visible = False : P.RaiseEvent_UpdateTracksView(Me)
                  Chn.Visible = True : P.RaiseEvent_UpdateTracksView(Me)
                  W.Frm.btnRecord_ButtonClick(Nothing, Nothing)
              End Sub)
        Assert.True(P.IsRecording)
        Thread.Sleep(500)
        W.Handler("btnStop_Click")
        Assert.Equal(2, Titles(Chn).Count(Function(t) t.StartsWith("Record ")))
    End Sub

End Class
