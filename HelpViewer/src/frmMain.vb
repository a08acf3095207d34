''' <summary>
''' Runs the help window: a tall panel of topic labels scrolls beside a pane that shows whatever the
''' hovered topic offers. Hovering over a topic underlines it and records it in prevSelection. The
''' pane then shows a video description in the text box, or loads an HTML page into the browser,
''' which becomes visible once the page has finished loading. Clicking a topic, or the play button,
''' opens that topic's video either from the local help folder or online, depending on the check
''' box. Resizing the window and turning the mouse wheel set the scroll bar, and the scroll bar's
''' value moves the panel up or down.
''' </summary>
Public Class frmMain

    Const Title As String = "Easy Audio Mixer 2 [Help]"

    Private Videos As New VideoInfoClass
    Private TopicDefaultFont As System.Drawing.Font
    Private TopicHighlightedFont As System.Drawing.Font
    ''' <summary>
    ''' Holds the topic last hovered over. The leave handler does nothing, so this topic stays
    ''' highlighted and selected until another topic is entered; clicking and the play button act on
    ''' it.
    ''' </summary>
    Private prevSelection As ctrlHelpLabel
    ''' <summary>
    ''' Holds the panel's designed height, captured on the first Resize; zero means it has not been
    ''' captured yet.
    ''' </summary>
    Private Panel1OriginalHeight As Integer

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The font restored on every topic is hlbl1's own font, so all topics are expected to
        ' share it.
        TopicDefaultFont = hlbl1.Font
        TopicHighlightedFont = New System.Drawing.Font(TopicDefaultFont, FontStyle.Underline)

        ' Only labels placed directly on Panel1 that name an HTML page or a video get handlers;
        ' other labels stay inert.
        For Each lbl As Control In Panel1.Controls
            If TypeOf lbl Is ctrlHelpLabel Then
                Dim ctrl As ctrlHelpLabel = DirectCast(lbl, ctrlHelpLabel)
                If ctrl.HTMLFile <> "" Or ctrl.VideoFile <> "" Then
                    AddHandler ctrl.Click, AddressOf hlbl1_Click
                    AddHandler ctrl.MouseEnter, AddressOf hlbl1_MouseEnter
                    AddHandler ctrl.MouseLeave, AddressOf hlbl1_MouseLeave
                    AddHandler ctrl.MouseMove, AddressOf hlbl1_MouseMove
                End If
            End If
        Next

        ' If the browser's ActiveX instance cannot be obtained, wBrowser stays Nothing and the
        ' form still loads.
        Try
            wBrowser = WebBrowser1.ActiveXInstance
        Catch ex As Exception
        End Try

        ' A failure here only warns the user; the video topics still work, but GetDescription is
        ' consulted later without loaded data.
        If Videos.LoadInfo(Util.GetAbsolutePath(My.Settings.HelpPath & "\videos.txt", True)) = False Then
            MsgBox("Error loading Video information")
        End If

        Me.Text = Title

        Try
            VScrollBar1.Focus()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub hlbl1_Click(sender As Object, e As EventArgs)

        ' Because MouseEnter fires before Click, prevSelection is normally the clicked label
        ' itself.
        If Not prevSelection Is Nothing Then
            If prevSelection.VideoFile <> "" Then
                btnPlayVideo_Click(sender, Nothing)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Chooses between four outcomes: a video with a description, a video without one, an HTML page
    ''' that exists, or nothing to show.
    ''' </summary>
    Private Sub hlbl1_MouseEnter(sender As Object, e As EventArgs)

        ClearPreviousSelection()

        ' The cast throws if the sender is not a help label; Shown passes hlbl1 for this reason.
        prevSelection = DirectCast(sender, ctrlHelpLabel)
        prevSelection.Font = TopicHighlightedFont
        If prevSelection.VideoFile <> "" Then
            lblTextTitle.Text = prevSelection.Text & " (Video)"
        Else
            lblTextTitle.Text = prevSelection.Text
        End If

        lblTextTitle.Visible = True

        If prevSelection.VideoFile <> "" Then
            Dim desc As String
            btnPlayVideo.Visible = True
            desc = Videos.GetDescription(prevSelection.VideoFile)
            If desc <> "" Then
                TextBox1.Text = desc
                TextBox1.Visible = True
                WebBrowser1.Visible = False
            Else
                TextBox1.Visible = False
                WebBrowser1.Visible = False
            End If

        Else
            btnPlayVideo.Visible = False
            If prevSelection.HTMLFile <> "" Then
                Dim absoluteHtmlFilePath As String = Util.GetAbsolutePath(My.Settings.HelpPath & "\" & prevSelection.HTMLFile, True)

                If IO.File.Exists(absoluteHtmlFilePath) Then
                    ' The browser is not made visible here; DocumentCompleted does that, so the
                    ' previous page stays on screen until the new one has loaded.
                    WebBrowser1.Navigate("file://" & absoluteHtmlFilePath)
                    TextBox1.Visible = False
                    Return

                End If
            End If


            WebBrowser1.Visible = False
            TextBox1.Visible = False
        End If

        ' Lets pending window messages, such as repaints of the pane, run straight away.
        Application.DoEvents()

    End Sub

    Private Sub hlbl1_MouseLeave(sender As Object, e As EventArgs)

    End Sub
    Private Sub hlbl1_MouseMove(sender As Object, e As MouseEventArgs)
    End Sub

    Private Sub ClearPreviousSelection()

        If Not prevSelection Is Nothing Then
            prevSelection.Font = TopicDefaultFont
            prevSelection = Nothing
        End If

    End Sub

    Public Sub OpenVideo(Filename As String)

        ' An empty name gives a critical message; a name whose file is missing locally gives a
        ' message that the video is only available online.
        If Filename <> "" Then
            Dim VideoFilePath As String = Util.GetAbsolutePath(My.Settings.HelpPath & "\" & Filename, True)
            If IO.File.Exists(VideoFilePath) Then
                ' Mono's shell start opens no files or addresses on Linux, so there xdg-open opens them;
                ' the path leaves the program, where MONO_IOMAP does not map its backslashes.
                If Environment.OSVersion.Platform = PlatformID.Unix Then System.Diagnostics.Process.Start("xdg-open", """" & VideoFilePath.Replace("\"c, "/"c) & """") Else System.Diagnostics.Process.Start(VideoFilePath)
            Else
                MsgBox("Video only avilable online", MsgBoxStyle.Exclamation)
            End If

        Else
            MsgBox("Invalid video file", MsgBoxStyle.Critical)
        End If

    End Sub


    Private Sub btnPlayVideo_Click(sender As Object, e As EventArgs) Handles btnPlayVideo.Click
        If Not prevSelection Is Nothing Then
            ' When checked, the video plays from the local file; otherwise its online address is
            ' opened, and any failure to open it is ignored.
            If CheckBox1.Checked Then
                OpenVideo(prevSelection.VideoFile)
            Else
                Try
                    If Environment.OSVersion.Platform = PlatformID.Unix Then System.Diagnostics.Process.Start("xdg-open", """" & prevSelection.YouTubeVideoURL & """") Else System.Diagnostics.Process.Start(prevSelection.YouTubeVideoURL)
                Catch ex As Exception
                End Try
            End If
        End If

    End Sub

    Dim WithEvents wBrowser As SHDocVw.WebBrowser
    Private Sub wBrowser_NewWindow3(ByRef ppDisp As Object, ByRef Cancel As Boolean, ByVal dwFlags As UInteger, ByVal bstrUrlContext As String, ByVal bstrUrl As String)

        ' get the URL from the webbrowser
        Dim url As String = Me.WebBrowser1.Document.ActiveElement.GetAttribute("href")

        ' Opens the requested address in the system's default handler, and Cancel stops the
        ' browser from opening its own window.
        System.Diagnostics.Process.Start(bstrUrl)

        ' don't do what we usually do
        Cancel = True

    End Sub

    Private Sub WebBrowser1_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted

        WebBrowser1.Visible = True
    End Sub

    Private Sub frmMain_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel

        If e.Delta = 0 Then Return
        If VScrollBar1.Enabled Then

            ' One wheel notch of 120 moves the view by 12: a value of 50 becomes 38, and the
            ' result goes to Util.FixBound with the bar's Minimum and Maximum.
            VScrollBar1.Value = Util.FixBound(CInt(VScrollBar1.Value - e.Delta / 10), VScrollBar1.Minimum, VScrollBar1.Maximum)
            VScrollBar1_ValueChanged(Nothing, Nothing)

        End If

    End Sub

    Private Sub frmMain_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize

        If Panel1OriginalHeight = 0 Then
            Panel1OriginalHeight = Panel1.Size.Height
        End If

        ' If the panel is taller than the window, the scroll range is the excess height: with a
        ' panel of 800 and a client height of 600, Maximum becomes 200. Otherwise the panel is
        ' pinned to the top, stretched to fit, and scrolling is off.
        If Panel1OriginalHeight > Me.ClientRectangle.Height Then
            If Panel1.Height <> Panel1OriginalHeight Then
                Panel1.Height = Panel1OriginalHeight
            End If
            VScrollBar1.Maximum = Panel1.Height - Me.ClientRectangle.Height
            VScrollBar1.Enabled = True

        Else
            Panel1.Top = 0
            VScrollBar1.Enabled = False
            Panel1.Height = Me.ClientRectangle.Height

        End If

    End Sub
    Private Sub VScrollBar1_ValueChanged(sender As Object, e As System.EventArgs) Handles VScrollBar1.ValueChanged
        ' A value of 200 sets Top to -200, which shifts the panel up so its lower part comes into
        ' view.
        Panel1.Top = -VScrollBar1.Value
    End Sub

    Private Sub frmMain_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown

        ' Selects the first topic so the pane is not empty when the window first appears.
        hlbl1_MouseEnter(hlbl1, Nothing)

    End Sub

    Private Sub CtrlHelpLabel5_Click(sender As Object, e As EventArgs)

    End Sub
End Class
