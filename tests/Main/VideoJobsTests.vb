Imports System.Reflection
Imports Main

''' <summary>
''' Video menu of the main window through frmMain's own handlers, on a project made as the start
''' menu makes it, with VideoTools built beside Main.exe.
''' </summary>
<Collection(MainWindowFixture.Name)>
Public Class VideoJobsTests

    ''' <summary>
    ''' The constructor resets this shared fixture and makes a fresh project named video; xUnit
    ''' creates a new instance for each test, so every test starts from that state.
    ''' </summary>
    Private ReadOnly Fx As MainWindowFixture
    Private ReadOnly Frm As frmMain
    Private ReadOnly Folder As String

    ''' <summary>Each test gets a new project.</summary>
    Public Sub New(ByVal Fx As MainWindowFixture)
        Me.Fx = Fx
        Fx.Reset()
        Fx.NewProject("video")
        Frm = Fx.Frm
        Folder = Fx.Folder
    End Sub

    ''' <summary>
    ''' An uncompressed AVI: Frames RGB24 frames of 32x24 at 5 frames a second, with 8 kHz mono PCM.
    ''' </summary>
    Private Shared Sub WriteAvi(ByVal FileName As String, ByVal Frames As Integer)
        Dim W As Integer = 32, H As Integer = 24, Fps As Integer = 5, Rate As Integer = 8000
        ' Each frame is 32 x 24 pixels at 3 bytes a pixel, which is 2304 bytes. Each frame's share
        ' of sound is 8000 \ 5 = 1600 samples of 2 bytes, which is 3200 bytes.
        Dim FrameBytes As Integer = W * 3 * H, SampleBytes As Integer = Rate \ Fps * 2
        ' Chunk writes a four-letter ASCII id, then the data length as a 4-byte integer, then the
        ' data. List wraps a kind name and its contents in a LIST chunk.
        Dim Chunk = Function(Id As String, Data As Byte()) System.Text.Encoding.ASCII.GetBytes(Id).Concat(BitConverter.GetBytes(Data.Length)).Concat(Data).ToArray()
        Dim List = Function(Kind As String, Data As Byte()) Chunk("LIST", System.Text.Encoding.ASCII.GetBytes(Kind).Concat(Data).ToArray())
        Dim Txt = Function(S As String) System.Text.Encoding.ASCII.GetBytes(S)
        Dim Avih As Byte() = Ints(1000000 \ Fps, 0, 0, &H10, Frames, 0, 2, 0, W, H, 0, 0, 0, 0)
        Dim VStrh As Byte() = Txt("vidsDIB ").Concat(Ints(0, 0, 0, 1, Fps, 0, Frames, FrameBytes, 0, 0, 0)).ToArray()
        Dim VStrf As Byte() = Ints(40, W, H).Concat(Shorts(1, 24)).Concat(Ints(0, FrameBytes, 0, 0, 0, 0)).ToArray()
        Dim AStrh As Byte() = Txt("auds").Concat(Ints(0, 0, 0, 1, Rate, 0, Rate \ Fps * Frames, SampleBytes, 0, 2, 0, 0)).ToArray()
        Dim AStrf As Byte() = Shorts(1, 1).Concat(Ints(Rate, Rate * 2)).Concat(Shorts(2, 16)).ToArray()
        ' The header list holds the main header, then one stream list for the video and one for
        ' the sound, in the same order as the 00db and 01wb chunks below.
        Dim Hdrl As Byte() = List("hdrl", Chunk("avih", Avih).Concat(List("strl", Chunk("strh", VStrh).Concat(Chunk("strf", VStrf)).ToArray())).Concat(List("strl", Chunk("strh", AStrh).Concat(Chunk("strf", AStrf)).ToArray())).ToArray())
        Dim Movi As New List(Of Byte)
        For F As Integer = 0 To Frames - 1
            ' Every pixel byte of frame F is F * 40 Mod 256. Frame 0 is 0 and frame 7 is 280 - 256
            ' = 24, so the frames differ from each other.
            Movi.AddRange(Chunk("00db", Enumerable.Repeat(CByte(F * 40 Mod 256), FrameBytes).ToArray()))
            ' The sound is a square wave of plus and minus 6000 that flips every 10 samples. Its
            ' 20-sample period gives 400 Hz at 8000 samples a second.
            Movi.AddRange(Chunk("01wb", Enumerable.Range(0, SampleBytes \ 2).SelectMany(Function(I) BitConverter.GetBytes(CShort(If(I Mod 20 < 10, 6000, -6000)))).ToArray()))
        Next
        File.WriteAllBytes(FileName, Chunk("RIFF", Txt("AVI ").Concat(Hdrl).Concat(List("movi", Movi.ToArray())).ToArray()))
    End Sub

    ''' <summary>
    ''' Ints and Shorts lay the values end to end at 4 and 2 bytes each, in the machine's byte
    ''' order.
    ''' </summary>
    Private Shared Function Ints(ByVal ParamArray V() As Integer) As Byte()
        Return V.SelectMany(Function(x) BitConverter.GetBytes(x)).ToArray()
    End Function

    Private Shared Function Shorts(ByVal ParamArray V() As Short) As Byte()
        Return V.SelectMany(Function(x) BitConverter.GetBytes(x)).ToArray()
    End Function

    <Fact>
    Public Sub AddVideo_ExtractsSnapshotsAndSound_PutsTheVideoTrackOnTop_RemoveVideoClearsIt()
        Dim Clip As String = Path.Combine(Folder, "clip.avi")
        ' 25 frames at 5 frames a second make a 5-second clip.
        WriteAvi(Clip, 25)
        Dim Before As Integer = Frm.Project.AudioChannels.Count
        ' The Answer callback receives a form and handles only the add-video dialog. It drops the
        ' clip through the dialog's DragDrop handler, then runs its OK button handler, and
        ' reflection reaches both because they are not public.
        Fx.Answer = Sub(F)
                        If TypeOf F IsNot frmAddVideoFile Then Exit Sub
                        Dim Data As New DataObject(DataFormats.FileDrop, New String() {Clip})
                        GetType(frmAddVideoFile).GetMethod("frmAddVideoFile_DragDrop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(F, New Object() {F, New DragEventArgs(Data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})
                        GetType(frmAddVideoFile).GetMethod("OK_Button_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(F, New Object() {Nothing, EventArgs.Empty})
                    End Sub

        Fx.Handler("mnuAddVideo_Click", Nothing, EventArgs.Empty)

        Assert.Empty(Fx.Messages)
        Assert.Equal(Clip, Frm.Project.Video.VideoFile)
        Assert.True(Frm.Project.Video.TotalSnapshots >= 2, "snapshots: " & Frm.Project.Video.TotalSnapshots)
        Assert.NotEmpty(Directory.GetFiles(Frm.Project.Paths.VideoSnapshotsPath.Replace("\", "/"), "*.jpg"))
        Assert.NotNull(Frm.Project.Video.SnapshotImage(0))
        ' The snapshot bar is turned on and the preview window opened for the new video.
        Assert.True(Frm.Project.Video.ShowVideoBar)
        Assert.True(Frm.TrackEditor.IsVideoVisible())
        Assert.Equal(Before + 1, Frm.Project.AudioChannels.Count)
        ' ChannelsOrder(0) is the first channel in order, so the new Video channel is placed above
        ' the channels the project was made with.
        Dim Top As Main.AudioChannel = Frm.Project.AudioChannel(Frm.Project.ChannelsOrder(0))
        Assert.Equal("Video", Top.ChannelName)
        Assert.True(Top.IsVideoAudio)
        Assert.True(File.Exists(Path.Combine(Folder, "Audio", "clip.wav")))

        ' Video > Remove video, answering Yes: the video and its sound channel go, one undo step.
        Fx.Reply = "Yes"
        ' After the removal, the video file is the empty string and the channel count is back to
        ' its value before the video was added.
        Fx.Handler("mnuRemoveVideo_Click", Nothing, EventArgs.Empty)
        Assert.Equal("", Frm.Project.Video.VideoFile)
        Assert.Equal(Before, Frm.Project.AudioChannels.Count)
    End Sub
End Class
