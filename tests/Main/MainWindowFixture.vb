Imports System.Reflection
Imports System.Threading
Imports Main
Imports Xunit.Abstractions

' The program starts once per process (its audio engine initializes once), and the other tests
' only initialize the engine when nothing has: the main window's tests run first.
<Assembly: TestCollectionOrderer("Tests.MainWindowFirstOrderer", "Tests")>

Public Class MainWindowFirstOrderer
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(ByVal TestCollections As IEnumerable(Of ITestCollection)) As IEnumerable(Of ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return TestCollections.OrderBy(Function(c) If(c.DisplayName = MainWindowFixture.Name, 0, 1))
    End Function
End Class

''' <summary>The test classes of the main window, which all share its one fixture.</summary>
<CollectionDefinition(MainWindowFixture.Name)>
Public Class MainWindowCollection
    Implements ICollectionFixture(Of MainWindowFixture)
End Class

''' <summary>
''' The program's main window, started once as the program starts it (licence check, settings,
''' effects, audio, then the start menu with no argument), on its own window thread. A test class
''' takes it as <c>&lt;Collection(MainWindowFixture.Name)&gt;</c> with a constructor argument, calls
''' Reset (and NewProject when it wants a new project) there, and drives the window through Run and
''' Handler. Each newly shown window is answered once, after the tick that finds it (so that the
''' timer goes on ticking in a window the answer opens): message boxes with the button named Reply
''' (their text is kept in Messages), the input list with its first input, any other window by
''' Answer when a test sets one, else the start menu with Create in the test's folder.
''' </summary>
Public Class MainWindowFixture
    Implements IDisposable

    Public Const Name As String = "Main window"
    Public Frm As frmMain
    ''' <summary>The project that the start menu made at the start.</summary>
    Public StartProject As ProjectClass
    ''' <summary>A new folder for each test, holding Tone: two seconds of tone as WriteTone writes it.</summary>
    Public Folder As String, Tone As String
    Public Answer As Action(Of Form)
    Public Reply As String
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>The settings, as shipped, that point at the programs Main starts.</summary>
    Public ReadOnly Shipped As New Dictionary(Of String, String)
    Private Invoker As Control
    Private AnswerFailure As Exception
    Private Shown As New List(Of Form)
    Private WithEvents Answering As System.Windows.Forms.Timer

    Public Sub New()
        ' Under the test runner {AppEXE} is the runner's folder: these settings are pointed from
        ' there at the programs built beside Main.exe, before anything reads them.
        Dim Up As String = String.Concat(Enumerable.Repeat("\..", Util.GetAbsolutePath("{AppEXE}", False).Trim("/"c).Split("/"c).Length))
        Dim Current As Object = Settings
        For Each Setting As String In {"MPEEncoder", "VideoTools"}
            Shipped(Setting) = Current(Setting)
            Current(Setting) = Replace(Shipped(Setting), "{AppEXE}", "{AppEXE}" & Up & Path.GetDirectoryName(GetType(frmMain).Assembly.Location))
        Next
        Reset()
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
            End Sub)
        WaitFor(Function() Frm.Project IsNot Nothing, 60000)
        StartProject = Frm.Project
    End Sub

    ''' <summary>Main's settings (My.Settings), by name.</summary>
    Public Shared ReadOnly Property Settings As Object
        Get
            Return GetType(frmMain).Assembly.GetType("Main.My.MySettings").GetProperty("Default", BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(Nothing)
        End Get
    End Property

    ''' <summary>
    ''' For a new test: a new Folder and Tone, no answers and messages of the last one, and the
    ''' windows it left open closed.
    ''' </summary>
    Public Sub Reset()
        Answer = Nothing
        Reply = "No"
        Messages.Clear()
        AnswerFailure = Nothing
        Folder = Path.Combine(Path.GetTempPath(), "eam " & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Tone = Path.Combine(Folder, "tone.wav")
        WriteTone(Tone, 2)
        If Frm Is Nothing Then Return
        Run(Sub()
                For Each F As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Visible AndAlso o IsNot Frm AndAlso o IsNot Frm.TrackEditor).ToList()
                    F.Close()
                Next
            End Sub)
    End Sub

    ''' <summary>A new project in the test's folder with the start menu's channels (audio, music, main).</summary>
    Public Function NewProject(ByVal FileTitle As String) As ProjectClass
        Run(Sub() Assert.True(Frm.CreateNewProject(Path.Combine(Folder, FileTitle & ".eamixer"), True)))
        Return Frm.Project
    End Function

    ''' <summary>A 440 Hz tone at half scale, 16-bit stereo 44100 Hz, Secs seconds long.</summary>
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

    ''' <summary>
    ''' Runs Work on the window thread (at once when already there), where the modal windows it
    ''' opens are answered; what went wrong in an answer fails it too.
    ''' </summary>
    Public Sub Run(ByVal Work As Action)
        If Not Invoker.InvokeRequired Then Work() : Return
        Dim Failure As Exception = Nothing
        Dim Done As IAsyncResult = Invoker.BeginInvoke(CType(Sub()
                                                             Try
                                                                 Work()
                                                             Catch ex As Exception
                                                                 Failure = ex
                                                             End Try
                                                         End Sub, MethodInvoker))
        ' A window that its answer left open fails the test instead of holding the run.
        Assert.True(Done.AsyncWaitHandle.WaitOne(60000), "The window thread is still inside a window.")
        If Failure Is Nothing Then Failure = AnswerFailure
        AnswerFailure = Nothing
        If Failure IsNot Nothing Then Throw New Exception(Failure.ToString(), Failure)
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

    ''' <summary>
    ''' Calls one of the main window's handlers on its thread, as its menu item or button does
    ''' (with Args when it takes others than the sender and empty event arguments).
    ''' </summary>
    Public Sub Handler(ByVal HandlerName As String, ByVal ParamArray Args() As Object)
        Run(Sub() GetType(frmMain).GetMethod(HandlerName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(Frm, If(Args.Length = 0, New Object() {Frm, EventArgs.Empty}, Args)))
    End Sub

    ''' <summary>A field of an object by name (a WithEvents field is a property over a hidden field).</summary>
    Public Shared Function Field(Of T)(ByVal Target As Object, ByVal FieldName As String) As T
        Dim Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim Prop As PropertyInfo = Target.GetType().GetProperty(FieldName, Flags)
        If Prop IsNot Nothing Then Return CType(Prop.GetValue(Target), T)
        Return CType(Target.GetType().GetField(FieldName, Flags).GetValue(Target), T)
    End Function

    Public Shared Function Find(Of T As Control)(ByVal F As Control, ByVal ControlName As String) As T
        Return CType(F.Controls.Find(ControlName, True)(0), T)
    End Function

    Private Sub Answering_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Answering.Tick
        Dim Visible As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
        For Each F As Form In Visible.Except(Shown).ToList()
            Dim Current As Action(Of Form) = Answer
            F.BeginInvoke(CType(Sub()
                                    Try
                                        AnswerForm(F, Current)
                                    Catch ex As Exception
                                        ' The test fails on it, instead of waiting on a window left open.
                                        AnswerFailure = ex
                                        F.Close()
                                    End Try
                                End Sub, MethodInvoker))
        Next
        Shown = Visible
    End Sub

    Private Sub AnswerForm(ByVal F As Form, ByVal Current As Action(Of Form))
        Select Case F.GetType().Name
            Case "MessageBoxForm"
                Messages.Add(CStr(F.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F)))
                Dim Buttons = F.Controls.OfType(Of Button)()
                Dim B = If(Buttons.FirstOrDefault(Function(x) x.Text.Replace("&", "") = Reply), Buttons.FirstOrDefault())
                If B IsNot Nothing Then B.PerformClick() Else F.Close()
            Case "frmChooseInput"
                Find(Of ListBox)(F, "ListBox1").SelectedIndex = 0
                Find(Of Button)(F, "OK_Button").PerformClick()
            Case Else
                If Current IsNot Nothing Then
                    Current(F)
                ElseIf TypeOf F Is frmEAMStartMenu Then
                    Find(Of ListBox)(F, "ListBox1").SelectedIndex = 0
                    Find(Of TextBox)(F, "TextBox2").Text = Path.Combine(Folder, "Start")
                    Find(Of Button)(F, "btnCreateNew").PerformClick()
                End If
        End Select
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Answer = Nothing
        Reply = "No"
        Run(Sub()
                If Frm.Project IsNot Nothing AndAlso Frm.Project.IsPlayingOrRecording Then Frm.Project.StopPlayback(False)
                Frm.Close()
                Answering.Enabled = False
            End Sub)
        Invoker.BeginInvoke(CType(Sub() Application.ExitThread(), MethodInvoker))
    End Sub
End Class
