Imports System.Reflection
Imports Main

''' <summary>
''' With no argument the start menu makes a new project with its channels; a project file or an
''' audio file dropped on the window takes the same two ways as the command line.
''' </summary>
<Collection(MainWindowFixture.Name)>
Public Class StartTests

    ''' <summary>
    ''' Fixture shared by the whole collection; xUnit builds a new StartTests for each test, so the
    ''' Reset here runs before every test.
    ''' </summary>
    Private ReadOnly Started As MainWindowFixture

    Public Sub New(ByVal Started As MainWindowFixture)
        Me.Started = Started
        Started.Reset()
    End Sub

    Private Sub Drop(ByVal File As String)
        Dim Data As New DataObject(DataFormats.FileDrop, New String() {File})
        ' OnDragDrop is protected on Control, so it is found by reflection with NonPublic and
        ' Instance and invoked on the window, which raises its DragDrop handling.
        Dim OnDragDrop As MethodInfo = GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance)
        Started.Run(Sub() OnDragDrop.Invoke(Started.Frm, New Object() {New DragEventArgs(Data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)}))
    End Sub

    Private Shared Function ChannelNames(ByVal P As ProjectClass) As String()
        ' The names come in ChannelsOrder order, so comparing two of these arrays checks the order
        ' of the channels as well as their names.
        Return P.ChannelsOrder.Select(Function(ID) P.Util.GetChannelName(ID)).ToArray()
    End Function

    <Fact>
    Public Sub NoArgument_StartMenuMakesNewProjectWithItsChannels()
        Assert.NotNull(Started.StartProject)
        Assert.Equal(New String() {"Channel 1", "Music 1", "Main 1"}, ChannelNames(Started.StartProject))
        ' The trial's date file is written on the first start.
        Assert.True(File.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Easy audio mixer 2", "pathcheck2.dat")))
    End Sub

    <Fact>
    Public Sub DroppedProjectFile_IsLoaded()
        Dim First As ProjectClass = Started.Frm.Project
        ' The current project is saved first so that its file exists on disk to be dropped.
        Started.Run(Sub() Assert.True(SaveFileManager.SaveProject(First, False)))
        Drop(First.Paths.MainPath & "\" & First.FileName)
        ' NotSame shows that the drop built a new project, while the equal file name and channel
        ' names show that it was read from the saved file.
        Assert.NotSame(First, Started.Frm.Project)
        Assert.Equal(First.FileName, Started.Frm.Project.FileName)
        Assert.Equal(ChannelNames(First), ChannelNames(Started.Frm.Project))
    End Sub

    <Fact>
    Public Sub DroppedAudioFile_GoesToTheStartMenusNewProject()
        Dim Wav As String = Path.Combine(Started.Folder, "eam start tone.wav")
        MainWindowFixture.WriteTone(Wav, 0.5)
        Dim First As ProjectClass = Started.Frm.Project
        Drop(Wav)
        Assert.NotSame(First, Started.Frm.Project)
        Dim Music As AudioChannel = Started.Frm.Project.AudioChannels.First(Function(c) c.IsMusicChannel)
        ' The only event on the music channel takes the dropped file's name, without its
        ' extension, as its title.
        Assert.Equal("eam start tone", Music.AudioEngineEvents.EventsList.Single().Title)
    End Sub

End Class
