Imports System.Reflection
Imports System.Threading
Imports Main
Imports Xunit.Abstractions

' The program starts once per process (its audio engine initializes once), and the other tests
' only initialize the engine when nothing has: the start's tests run first.
<Assembly: TestCollectionOrderer("Tests.StartFirstOrderer", "Tests")>

Public Class StartFirstOrderer
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(ByVal TestCollections As IEnumerable(Of ITestCollection)) As IEnumerable(Of ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return TestCollections.OrderBy(Function(c) If(c.DisplayName.EndsWith(".StartTests"), 0, 1))
    End Function
End Class

''' <summary>
''' The program's start as frmMain runs it (licence check, settings, audio, then the start menu with
''' no argument), once, on its own window thread; the start's windows are answered as a user would.
''' </summary>
Public Class StartFixture
    Implements IDisposable

    Public Frm As frmMain
    Public StartProject As ProjectClass
    Private Invoker As Control
    Private ReadOnly Answered As New HashSet(Of Form)
    Private WithEvents Answering As System.Windows.Forms.Timer

    Public Sub New()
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
        Run(Sub()
                Answering = New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
                Frm = New frmMain()
                Frm.Show()
                Dim Deadline As Date = Now.AddSeconds(60)
                Do While Frm.Project Is Nothing AndAlso Now < Deadline
                    Application.DoEvents()
                Loop
                StartProject = Frm.Project
            End Sub)
    End Sub

    ''' <summary>Runs Work on the window thread, where the start's modal windows are answered.</summary>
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

    ''' <summary>
    ''' Each window once: "No" to a question, the first input of the input list, and Create in the
    ''' start menu with the project in a new folder. The click runs after the tick, so that the
    ''' windows it opens are answered too.
    ''' </summary>
    Private Sub Answering_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Answering.Tick
        ' Once the start tests are done, the windows of the next test classes are not this timer's.
        If Finished Then Answering.Enabled = False : Return
        For Each F As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not F.Visible OrElse Not Answered.Add(F) Then Continue For
            Dim Answer As Button = Nothing
            Select Case F.GetType().Name
                Case "frmEAMStartMenu"
                    CType(F.Controls.Find("ListBox1", True)(0), ListBox).SelectedIndex = 0
                    F.Controls.Find("TextBox2", True)(0).Text = Path.Combine(Path.GetTempPath(), "eam start " & Guid.NewGuid().ToString("N"))
                    Answer = CType(F.Controls.Find("btnCreateNew", True)(0), Button)
                Case "frmChooseInput"
                    CType(F.Controls.Find("ListBox1", True)(0), ListBox).SelectedIndex = 0
                    Answer = CType(F.Controls.Find("OK_Button", True)(0), Button)
                Case "MessageBoxForm"
                    Dim Buttons = F.Controls.OfType(Of Button)()
                    Answer = If(Buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = "No"), Buttons.FirstOrDefault())
            End Select
            If Answer IsNot Nothing Then F.BeginInvoke(CType(AddressOf Answer.PerformClick, MethodInvoker))
        Next
    End Sub

    Private Finished As Boolean

    Public Sub Dispose() Implements IDisposable.Dispose
        Run(Sub() Frm.Close())
        Finished = True
        Invoker.BeginInvoke(CType(Sub() Application.ExitThread(), MethodInvoker))
    End Sub
End Class

''' <summary>
''' With no argument the start menu makes a new project with its channels; a project file or an
''' audio file dropped on the window takes the same two ways as the command line.
''' </summary>
Public Class StartTests
    Implements IClassFixture(Of StartFixture)

    Private ReadOnly Started As StartFixture

    Public Sub New(ByVal Started As StartFixture)
        Me.Started = Started
    End Sub

    Private Sub Drop(ByVal File As String)
        Dim Data As New DataObject(DataFormats.FileDrop, New String() {File})
        Dim OnDragDrop As MethodInfo = GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance)
        Started.Run(Sub() OnDragDrop.Invoke(Started.Frm, New Object() {New DragEventArgs(Data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)}))
    End Sub

    Private Shared Function ChannelNames(ByVal P As ProjectClass) As String()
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
        Started.Run(Sub() Assert.True(SaveFileManager.SaveProject(First, False)))
        Drop(First.Paths.MainPath & "\" & First.FileName)
        Assert.NotSame(First, Started.Frm.Project)
        Assert.Equal(First.FileName, Started.Frm.Project.FileName)
        Assert.Equal(ChannelNames(First), ChannelNames(Started.Frm.Project))
    End Sub

    <Fact>
    Public Sub DroppedAudioFile_GoesToTheStartMenusNewProject()
        Dim Wav As String = Path.Combine(Path.GetTempPath(), "eam start tone.wav")
        ' Half a second of 16-bit stereo silence at 44100 Hz.
        Using W As New BinaryWriter(File.Create(Wav))
            Dim DataLen As Integer = 44100 * 4 \ 2
            W.Write("RIFF".ToCharArray()) : W.Write(36 + DataLen) : W.Write("WAVEfmt ".ToCharArray())
            W.Write(16) : W.Write(CShort(1)) : W.Write(CShort(2)) : W.Write(44100) : W.Write(44100 * 4) : W.Write(CShort(4)) : W.Write(CShort(16))
            W.Write("data".ToCharArray()) : W.Write(DataLen) : W.Write(New Byte(DataLen - 1) {})
        End Using
        Dim First As ProjectClass = Started.Frm.Project
        Drop(Wav)
        Assert.NotSame(First, Started.Frm.Project)
        Dim Music As AudioChannel = Started.Frm.Project.AudioChannels.First(Function(c) c.IsMusicChannel)
        Assert.Equal("eam start tone", Music.AudioEngineEvents.EventsList.Single().Title)
    End Sub

End Class
