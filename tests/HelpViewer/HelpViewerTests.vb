Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' The help viewer's jobs through frmMain as the program shows it, on a help folder that each test
''' writes and My.Settings.HelpPath points at.
''' </summary>
Public Class HelpViewerTests
    Implements IDisposable

    Private Const MusicVideo As String = "Music - 1 - Add music file.avi"
    Private ReadOnly HelpFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Help As HelpViewer.frmMain

    <DllImport("libc")>
    Private Shared Function setenv(name As String, value As String, overwrite As Integer) As Integer
    End Function

    <DllImport("libc")>
    Private Shared Function chmod(path As String, mode As UInteger) As Integer
    End Function

    Public Sub New()
        Directory.CreateDirectory(HelpFolder)
        File.WriteAllText(Path.Combine(HelpFolder, "videos.txt"), MusicVideo & vbLf & "Adds a song" & vbLf & "to a channel." & vbLf)
        File.WriteAllText(Path.Combine(HelpFolder, "configuration.html"), "<html><body>Configuration</body></html>")
        File.WriteAllText(Path.Combine(HelpFolder, "support.html"), "<html><body>Support</body></html>")
        HelpViewer.My.MySettings.Default.HelpPath = HelpFolder
        Help = New HelpViewer.frmMain
        Help.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Help.Close()
        Directory.Delete(HelpFolder, True)
    End Sub

    ''' <summary>Moves the pointer onto a topic, as the label's MouseEnter does.</summary>
    Private Shared Sub PointAt(topic As Control)
        GetType(Control).GetMethod("OnMouseEnter", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(topic, New Object() {EventArgs.Empty})
    End Sub

    ''' <summary>Clicks Open video, closes the message box it shows and returns the box's text.</summary>
    Private Function ClickOpenVideoForMessage() As String
        Dim message As String = Nothing
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each box As Form In Application.OpenForms
                                        If box IsNot Help Then
                                            closer.Stop()
                                            ' Mono's message box keeps its text in this field.
                                            message = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                            box.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        closer.Start()
        Help.btnPlayVideo.PerformClick()
        closer.Dispose()
        Return message
    End Function

    <Fact>
    Public Sub WindowIsTitledAndListsTheTopics()
        Dim topics As List(Of String) = Help.Panel1.Controls.OfType(Of HelpViewer.ctrlHelpLabel)().Select(Function(t) t.Text).ToList()

        Assert.Equal("Easy Audio Mixer 2 [Help]", Help.Text)
        Assert.Equal(37, topics.Count)
        Assert.Contains("Configuration", topics)
        Assert.Contains("7- Track edit mode", topics)
    End Sub

    <Fact>
    Public Sub HtmlTopicGoesToTheBrowserPane()
        PointAt(Help.CtrlHelpLabel4)
        PointAt(Help.CtrlHelpLabel1)

        Assert.Equal("Configuration", Help.lblTextTitle.Text)
        Assert.False(Help.TextBox1.Visible)
        Assert.False(Help.btnPlayVideo.Visible)
        ' Mono's WebBrowser has no engine, so the test ends the loading as an engine does.
        GetType(WebBrowser).GetMethod("OnDocumentCompleted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Help.WebBrowser1, New Object() {New WebBrowserDocumentCompletedEventArgs(Nothing)})
        Assert.True(Help.WebBrowser1.Visible)
        ' A page that is there is navigated to and keeps the pane; a missing one hides it.
        PointAt(Help.CtrlHelpLabel34)
        Assert.True(Help.WebBrowser1.Visible)
        PointAt(Help.CtrlHelpLabel33)
        Assert.False(Help.WebBrowser1.Visible)
    End Sub

    <Fact>
    Public Sub VideoTopicShowsTitleDescriptionAndButton()
        PointAt(Help.CtrlHelpLabel4)

        Assert.Equal("1- Add music file (Video)", Help.lblTextTitle.Text)
        Assert.Equal("Adds a song" & vbNewLine & "to a channel." & vbNewLine, Help.TextBox1.Text)
        Assert.True(Help.TextBox1.Visible)
        Assert.True(Help.btnPlayVideo.Visible)
    End Sub

    <Fact>
    Public Sub OpenVideoOpensOnlineOrLocalOrSaysOnlineOnly()
        ' A stand-in desktop opener, first on the PATH, records what the program hands it.
        Dim opened As String = Path.Combine(HelpFolder, "opened.txt")
        Dim opener As String = Path.Combine(HelpFolder, "xdg-open")
        File.WriteAllText(opener, "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & opened & """" & vbLf)
        chmod(opener, &O755UI)
        setenv("PATH", HelpFolder & ":" & Environment.GetEnvironmentVariable("PATH"), 1)
        PointAt(Help.CtrlHelpLabel4)

        Help.btnPlayVideo.PerformClick()
        Help.CheckBox1.Checked = True
        Dim message As String = ClickOpenVideoForMessage()
        File.WriteAllText(Path.Combine(HelpFolder, MusicVideo), "")
        Help.btnPlayVideo.PerformClick()
        ' The opener runs beside the program: give it a few seconds to write both lines.
        Dim waited As Integer = 0
        Do While waited < 5000 AndAlso (Not File.Exists(opened) OrElse File.ReadAllLines(opened).Length < 2)
            Threading.Thread.Sleep(100)
            waited += 100
        Loop

        Assert.Equal("Video only avilable online", message)
        Assert.Equal({"https://www.youtube.com/watch?v=FpKZaYb8bsg", Path.Combine(HelpFolder, MusicVideo)}, File.ReadAllLines(opened))
    End Sub

    <Fact>
    Public Sub VideoInfoTakesEntriesFromAviLines()
        Dim info As New HelpViewer.VideoInfoClass
        Dim videos As String = Path.Combine(HelpFolder, "videos.txt")
        File.WriteAllText(videos, "Before any video" & vbLf & "  Intro.AVI  " & vbLf & "First line" & vbLf & vbLf & "Second line" & vbLf & "Other.avi" & vbLf & "Its line" & vbLf)

        Assert.True(info.LoadInfo(videos))
        Assert.Equal("First line" & vbNewLine & "Second line" & vbNewLine, CStr(info.GetDescription("intro.avi")))
        Assert.Equal("", CStr(info.GetDescription("Unknown.avi")))
        Assert.False(info.LoadInfo(Path.Combine(HelpFolder, "missing.txt")))
    End Sub

End Class
