Imports System.Reflection
Imports System.Threading
Imports AudioEngine
Imports Main

''' <summary>
''' The program's main window with a project of its own (audio, music and main channel, as the
''' start menu creates it). The window is the one the program already shows in this process, or,
''' when none is up yet, one started as frmMain starts. Its modal windows are answered by Answer.
''' </summary>
Public Class AudioJobsFixture
    Implements IDisposable

    Public Frm As frmMain
    Public Folder As String
    Public Tone As String
    ''' <summary>Answers each newly shown window once; "MessageBoxForm" etc. by type name.</summary>
    Public Answer As Action(Of Form)
    ''' <summary>What went wrong in an answer (the window is then closed).</summary>
    Public AnswerFailure As Exception
    Private StartedHere As Boolean, Unshown As Boolean
    Private Invoker As Control
    Private ReadOnly Answered As New HashSet(Of Form)
    Private WithEvents Answering As System.Windows.Forms.Timer

    Public Sub New()
        Folder = Path.Combine(Path.GetTempPath(), "eam audio jobs " & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Tone = Path.Combine(Folder, "tone.wav")
        WriteTone(Tone, 2)
        Frm = Application.OpenForms.OfType(Of frmMain)().FirstOrDefault(Function(f) Not f.IsDisposed)
        If Frm Is Nothing Then
            Dim Ready As New ManualResetEvent(False)
            Dim UI As New Thread(Sub()
                                     Invoker = New Control()
                                     Invoker.CreateControl()
                                     Ready.Set()
                                     Application.Run()
                                 End Sub)
            UI.IsBackground = True
            UI.SetApartmentState(ApartmentState.STA)
            UI.Start()
            Ready.WaitOne()
            StartedHere = True
            Run(Sub()
                    Answering = New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
                    Frm = New frmMain()
                    If AE.Global_Initialized Then
                        ' The engine starts once per process: after another class's main window, this
                        ' one is joined as its Load and Shown do, and the start menu's Create is made.
                        Unshown = True
                        GetType(Form).GetMethod("OnLoad", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Frm, New Object() {EventArgs.Empty})
                        VSTManager.ScanVSTs()
                        Frm.TrackEditor = New frmTrackEditor()
                        Frm.CreateNewProject(Path.Combine(Folder, "Start", "Start.eamixer"), True)
                    Else
                        Frm.Show()
                    End If
                End Sub)
            Assert.True(WaitFor(Function() Frm.Project IsNot Nothing, 60000), "The start menu made no project.")
        Else
            Invoker = Frm
            Run(Sub() Answering = New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True})
        End If
    End Sub

    ''' <summary>Half a second of A 440 Hz at half scale per second asked, 16-bit stereo 44100 Hz.</summary>
    Public Shared Sub WriteTone(ByVal FileName As String, ByVal Secs As Double)
        Dim Frames As Integer = CInt(44100 * Secs)
        Using W As New BinaryWriter(File.Create(FileName))
            W.Write("RIFF".ToCharArray()) : W.Write(36 + Frames * 4) : W.Write("WAVEfmt ".ToCharArray())
            W.Write(16) : W.Write(CShort(1)) : W.Write(CShort(2)) : W.Write(44100) : W.Write(44100 * 4) : W.Write(CShort(4)) : W.Write(CShort(16))
            W.Write("data".ToCharArray()) : W.Write(Frames * 4)
            For i As Integer = 0 To Frames - 1
                Dim S As Short = CShort(16000 * Math.Sin(2 * Math.PI * 440 * i / 44100))
                W.Write(S) : W.Write(S)
            Next
        End Using
    End Sub

    ''' <summary>Runs Work on the window's thread, where its modal windows are answered.</summary>
    Public Sub Run(ByVal Work As Action)
        Dim Failure As Exception = Nothing
        Invoker.Invoke(CType(Sub()
                                 Try
                                     Work()
                                 Catch ex As Exception
                                     Failure = ex
                                 End Try
                             End Sub, MethodInvoker))
        If Failure IsNot Nothing Then Throw New Exception(Failure.Message, Failure)
    End Sub

    ''' <summary>Waits on the test's thread while the window's thread runs.</summary>
    Public Function WaitFor(ByVal Condition As Func(Of Boolean), ByVal TimeoutMS As Integer) As Boolean
        Dim Clock As Stopwatch = Stopwatch.StartNew()
        Do
            Dim Met As Boolean
            Run(Sub() Met = Condition())
            If Met Then Return True
            If Clock.ElapsedMilliseconds > TimeoutMS Then Return False
            Thread.Sleep(50)
        Loop
    End Function

    ''' <summary>Calls a handler of the main window (or another object) by name, as its control would.</summary>
    Public Shared Sub Handler(ByVal Target As Object, ByVal Name As String)
        Dim M As MethodInfo = Target.GetType().GetMethod(Name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        M.Invoke(Target, New Object() {Target, EventArgs.Empty})
    End Sub

    Public Shared Function Field(Of T)(ByVal Target As Object, ByVal Name As String) As T
        ' A WithEvents field is a property over a hidden field.
        Dim Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim Prop As PropertyInfo = Target.GetType().GetProperty(Name, Flags)
        If Prop IsNot Nothing Then Return CType(Prop.GetValue(Target), T)
        Return CType(Target.GetType().GetField(Name, Flags).GetValue(Target), T)
    End Function

    Private Sub AnswerStart(ByVal F As Form)
        Select Case F.GetType().Name
            Case "frmEAMStartMenu"
                CType(F.Controls.Find("ListBox1", True)(0), ListBox).SelectedIndex = 0
                F.Controls.Find("TextBox2", True)(0).Text = Path.Combine(Folder, "Start")
                CType(F.Controls.Find("btnCreateNew", True)(0), Button).PerformClick()
            Case "frmChooseInput"
                CType(F.Controls.Find("ListBox1", True)(0), ListBox).SelectedIndex = 0
                CType(F.Controls.Find("OK_Button", True)(0), Button).PerformClick()
            Case "MessageBoxForm"
                Dim Buttons = F.Controls.OfType(Of Button)()
                Dim No = If(Buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = "No"), Buttons.FirstOrDefault())
                If No IsNot Nothing Then No.PerformClick() Else F.Close()
        End Select
    End Sub

    Private Sub Answering_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Answering.Tick
        For Each F As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not F.Visible OrElse Not Answered.Add(F) Then Continue For
            ' Answered after this tick returns, so the timer goes on ticking in the window that
            ' the answer may open.
            Dim Current As Action(Of Form) = If(Answer, AddressOf AnswerStart)
            F.BeginInvoke(CType(Sub()
                                    Try
                                        Current(F)
                                    Catch ex As Exception
                                        AnswerFailure = ex
                                        F.Close()
                                    End Try
                                End Sub, MethodInvoker))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Run(Sub()
                Answering.Enabled = False
                If Frm.Project IsNot Nothing AndAlso Frm.Project.IsPlayingOrRecording Then Frm.Project.StopPlayback(False)
            End Sub)
        If Unshown Then
            Run(Sub()
                    Frm.Project.Deactivate()
                    Frm.Dispose()
                End Sub)
            Invoker.BeginInvoke(CType(Sub() Application.ExitThread(), MethodInvoker))
        ElseIf StartedHere Then
            Answer = Nothing
            Run(Sub() Frm.Close())
            Invoker.BeginInvoke(CType(Sub() Application.ExitThread(), MethodInvoker))
        End If
    End Sub
End Class

''' <summary>
''' Jobs 4 to 6 of the main window: audio files onto a track (drop, music library, the grid menu's
''' insert), playback with the cursor, label and meters, and recording in each mode.
''' </summary>
Public Class AudioJobsTests
    Implements IClassFixture(Of AudioJobsFixture)

    Private ReadOnly W As AudioJobsFixture
    Private P As ProjectClass

    ''' <summary>Each test gets a new project (audio, music and main channel), as the start menu makes it.</summary>
    Public Sub New(ByVal W As AudioJobsFixture)
        Me.W = W
        W.Answer = Nothing
        W.Run(Sub() Assert.True(W.Frm.CreateNewProject(Path.Combine(W.Folder, Guid.NewGuid().ToString("N"), "Jobs.eamixer"), True)))
        P = W.Frm.Project
    End Sub

    Private Function Row(ByVal ChannelID As Long) As Object
        Dim Rows As IEnumerable = AudioJobsFixture.Field(Of IEnumerable)(W.Frm.TrackEditor, "Channels")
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
                  Dim Pt As Point = TE.PointToScreen(New Point(R.X + 40, R.Y + AudioJobsFixture.Field(Of Control)(TE, "PanelContainer").Top + 5))
                  Dim Args As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {W.Tone}), 0, Pt.X, Pt.Y, DragDropEffects.Copy, DragDropEffects.None)
                  Dim Container As Control = AudioJobsFixture.Field(Of Control)(TE, "GfControlContainer1")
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
                               ' Not at the project's end, but at the time typed.
                               CType(F.Controls.Find("CheckBox1", True)(0), CheckBox).Checked = False
                               F.Controls.Find("txtPosition", True)(0).Text = "00:03"
                               CType(F.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                       End Select
                   End Sub
        W.Run(Sub()
                  Music.Selected = True
                  AudioJobsFixture.Handler(W.Frm, "btnChnTAB_AddMusicFile_Click")
              End Sub)
        Assert.Null(W.AnswerFailure)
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
        Return AudioJobsFixture.Field(Of ToolStripLabel)(W.Frm, "lblPosition").Text
    End Function

    Private Function MeterLeft(ByVal ChannelID As Long) As Double
        Return AudioJobsFixture.Field(Of Double)(AudioJobsFixture.Field(Of Object)(Row(ChannelID).AudioController, "VUMeter"), "LeftValue")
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
        W.Run(Sub() AudioJobsFixture.Handler(W.Frm, "btnPause_Click"))
        Dim Held As Double = P.Cursor.Position
        Assert.False(P.IsPlaying)
        Assert.InRange(Held, 0.5, 1)
        ' Play goes on from the held position; a seek while playing restarts from the new one.
        W.Run(Sub() W.Frm.btnStart_Click(Nothing, Nothing))
        W.Run(Sub() P.Seek(10))
        Assert.True(P.IsPlaying)
        Assert.True(W.WaitFor(Function() P.Cursor.Position > 10.2, 2000))
        W.Run(Sub() AudioJobsFixture.Handler(W.Frm, "btnStop_Click"))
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
        W.Run(Sub() AudioJobsFixture.Handler(W.Frm, "btnStop_Click"))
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

End Class
