Imports System.Reflection
Imports AudioEngine
Imports Main

''' <summary>
''' Video menu of the main window through frmMain's own handlers, on a project made as the start
''' menu makes it (the window is loaded, not shown), with VideoTools built beside Main.exe.
''' </summary>
Public Class VideoJobsTests
    Implements IDisposable

    Private Frm As frmMain
    Private Folder As String
    Private WithEvents Answering As System.Windows.Forms.Timer
    Private ReadOnly Handled As New HashSet(Of Form)
    Private ReadOnly Messages As New List(Of String)
    Private DropFile As String

    ''' <summary>
    ''' Under the test runner {AppEXE} is the runner's folder: the VideoTools setting is pointed from
    ''' there at the VideoTools.exe built beside Main.exe.
    ''' </summary>
    Shared Sub New()
        Dim Settings As Type = GetType(frmMain).Assembly.GetType("Main.My.MySettings")
        Dim Current As Object = Settings.GetProperty("Default").GetValue(Nothing)
        Dim Setting As String = CStr(Settings.GetProperty("VideoTools").GetValue(Current))
        If Setting.Contains("{AppEXE}\..") Then Return
        Dim AppExe As String = Util.GetAbsolutePath("{AppEXE}", False)
        Dim Built As String = Path.GetDirectoryName(GetType(frmMain).Assembly.Location)
        Dim Up As String = String.Concat(Enumerable.Repeat("\..", AppExe.Trim("/"c).Split("/"c).Length))
        Settings.GetProperty("VideoTools").SetValue(Current, Replace(Setting, "{AppEXE}", "{AppEXE}" & Up & Built))
    End Sub

    Public Sub New()
        If Not AE.Global_Initialized Then Assert.True(AE.Global_Init(0), AE.Global_Init_ERRORMSG)
        Frm = New frmMain()
        GetType(Form).GetMethod("OnLoad", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Frm, New Object() {EventArgs.Empty})
        Frm.TrackEditor = New frmTrackEditor()
        Folder = Path.Combine(Path.GetTempPath(), "eam video " & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Answering = New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
        Assert.True(Frm.CreateNewProject(Folder & "\video.eamixer", True))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Answering.Enabled = False
        For Each F As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Visible AndAlso o IsNot Frm).ToList()
            F.Close()
        Next
        If Frm.Project IsNot Nothing Then Frm.Project.Deactivate()
        Frm.Dispose()
    End Sub

    ''' <summary>
    ''' The Add video window gets DropFile dropped on it, then OK; message boxes get their first button.
    ''' </summary>
    Private Sub Answering_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Answering.Tick
        For Each F As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If F Is Frm OrElse TypeOf F Is frmVideoPreview OrElse Not F.Visible OrElse Handled.Contains(F) Then Continue For
            Handled.Add(F)
            If TypeOf F Is frmAddVideoFile Then
                Dim Data As New DataObject(DataFormats.FileDrop, New String() {DropFile})
                GetType(frmAddVideoFile).GetMethod("frmAddVideoFile_DragDrop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(F, New Object() {F, New DragEventArgs(Data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})
                GetType(frmAddVideoFile).GetMethod("OK_Button_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(F, New Object() {Nothing, EventArgs.Empty})
            Else
                If F.GetType().Name.Contains("MessageBox") Then Messages.Add(String.Join(" | ", F.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                Dim Buttons = F.Controls.OfType(Of Button)().Concat(F.Controls.Cast(Of Control)().SelectMany(Function(c) c.Controls.OfType(Of Button)())).ToList()
                Dim Yes As Button = Buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")
                If Yes IsNot Nothing Then Yes.PerformClick() Else If Buttons.Count > 0 Then Buttons(0).PerformClick() Else F.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' An uncompressed AVI: Frames RGB24 frames of 32x24 at 5 frames a second, with 8 kHz mono PCM.
    ''' </summary>
    Private Shared Sub WriteAvi(ByVal FileName As String, ByVal Frames As Integer)
        Dim W As Integer = 32, H As Integer = 24, Fps As Integer = 5, Rate As Integer = 8000
        Dim FrameBytes As Integer = W * 3 * H, SampleBytes As Integer = Rate \ Fps * 2
        Dim Chunk = Function(Id As String, Data As Byte()) System.Text.Encoding.ASCII.GetBytes(Id).Concat(BitConverter.GetBytes(Data.Length)).Concat(Data).ToArray()
        Dim List = Function(Kind As String, Data As Byte()) Chunk("LIST", System.Text.Encoding.ASCII.GetBytes(Kind).Concat(Data).ToArray())
        Dim Txt = Function(S As String) System.Text.Encoding.ASCII.GetBytes(S)
        Dim Avih As Byte() = Ints(1000000 \ Fps, 0, 0, &H10, Frames, 0, 2, 0, W, H, 0, 0, 0, 0)
        Dim VStrh As Byte() = Txt("vidsDIB ").Concat(Ints(0, 0, 0, 1, Fps, 0, Frames, FrameBytes, 0, 0, 0)).ToArray()
        Dim VStrf As Byte() = Ints(40, W, H).Concat(Shorts(1, 24)).Concat(Ints(0, FrameBytes, 0, 0, 0, 0)).ToArray()
        Dim AStrh As Byte() = Txt("auds").Concat(Ints(0, 0, 0, 1, Rate, 0, Rate \ Fps * Frames, SampleBytes, 0, 2, 0, 0)).ToArray()
        Dim AStrf As Byte() = Shorts(1, 1).Concat(Ints(Rate, Rate * 2)).Concat(Shorts(2, 16)).ToArray()
        Dim Hdrl As Byte() = List("hdrl", Chunk("avih", Avih).Concat(List("strl", Chunk("strh", VStrh).Concat(Chunk("strf", VStrf)).ToArray())).Concat(List("strl", Chunk("strh", AStrh).Concat(Chunk("strf", AStrf)).ToArray())).ToArray())
        Dim Movi As New List(Of Byte)
        For F As Integer = 0 To Frames - 1
            Movi.AddRange(Chunk("00db", Enumerable.Repeat(CByte(F * 40 Mod 256), FrameBytes).ToArray()))
            Movi.AddRange(Chunk("01wb", Enumerable.Range(0, SampleBytes \ 2).SelectMany(Function(I) BitConverter.GetBytes(CShort(If(I Mod 20 < 10, 6000, -6000)))).ToArray()))
        Next
        File.WriteAllBytes(FileName, Chunk("RIFF", Txt("AVI ").Concat(Hdrl).Concat(List("movi", Movi.ToArray())).ToArray()))
    End Sub

    Private Shared Function Ints(ByVal ParamArray V() As Integer) As Byte()
        Return V.SelectMany(Function(x) BitConverter.GetBytes(x)).ToArray()
    End Function

    Private Shared Function Shorts(ByVal ParamArray V() As Short) As Byte()
        Return V.SelectMany(Function(x) BitConverter.GetBytes(x)).ToArray()
    End Function

    <Fact>
    Public Sub AddVideo_ExtractsSnapshotsAndSound_PutsTheVideoTrackOnTop_RemoveVideoClearsIt()
        DropFile = Path.Combine(Folder, "clip.avi")
        WriteAvi(DropFile, 25)
        Dim Before As Integer = Frm.Project.AudioChannels.Count

        Frm.mnuAddVideo_Click(Nothing, EventArgs.Empty)

        Assert.Empty(Messages)
        Assert.Equal(DropFile, Frm.Project.Video.VideoFile)
        Assert.True(Frm.Project.Video.TotalSnapshots >= 2, "snapshots: " & Frm.Project.Video.TotalSnapshots)
        Assert.NotEmpty(Directory.GetFiles(Frm.Project.Paths.VideoSnapshotsPath.Replace("\", "/"), "*.jpg"))
        Assert.NotNull(Frm.Project.Video.SnapshotImage(0))
        ' The snapshot bar is turned on and the preview window opened for the new video.
        Assert.True(Frm.Project.Video.ShowVideoBar)
        Assert.True(Frm.TrackEditor.IsVideoVisible())
        Assert.Equal(Before + 1, Frm.Project.AudioChannels.Count)
        Dim Top As Main.AudioChannel = Frm.Project.AudioChannel(Frm.Project.ChannelsOrder(0))
        Assert.Equal("Video", Top.ChannelName)
        Assert.True(Top.IsVideoAudio)
        Assert.True(File.Exists(Path.Combine(Folder, "Audio", "clip.wav")))

        ' Video > Remove video, answering Yes: the video and its sound channel go, one undo step.
        GetType(frmMain).GetMethod("mnuRemoveVideo_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Frm, New Object() {Nothing, EventArgs.Empty})
        Assert.Equal("", Frm.Project.Video.VideoFile)
        Assert.Equal(Before, Frm.Project.AudioChannels.Count)
    End Sub
End Class
