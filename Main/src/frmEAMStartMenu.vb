' Serves as a start menu for creating a project, empty or copied from a template folder, or for
' opening a recent or browsed project. Load fills the recent-file and template lists and seeds the
' destination path. TextBox1_TextChanged keeps the path's last segment in step with the project
' name, using PrevText to tell whether the user edited the path by hand. btnCreateNew_Click runs
' from the button, from Enter in either text box, or from a template double-click. It builds the
' folder and project file, optionally adds video, and puts any audio file held in lblAddFile.Tag
' at the start of a music channel.
Imports System.Windows.Forms
Imports Main.GlobalModule

Public Class frmEAMStartMenu

    ''' <summary>
    ''' Wraps a recent-file path so the list shows name and folder while double-click still gets the
    ''' full path, e.g. "C:\P\Song.eamixer" is shown as "Song   (C:\P)".
    ''' </summary>
    Private Class MRUListItem
        Public FilePath As String

        Public Overrides Function ToString() As String
            Return System.IO.Path.GetFileNameWithoutExtension(Me.FilePath) & "   (" & System.IO.Path.GetDirectoryName(Me.FilePath) & ")"
        End Function

        Public Sub New(ByVal FilePath As String)
            Me.FilePath = FilePath
        End Sub

    End Class

#Region " Private Variables "

    ''' <summary>
    ''' Name last appended to the destination path; TextBox1_TextChanged compares it with the path's
    ''' last segment to choose between replacing and appending.
    ''' </summary>
    Private PrevText As String = ""
    Private DefaultProject As String = "2 voices + 2 music"

#End Region

#Region " Public Methods "

    Private Sub frmEAMStartMenu_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim wFiles() As String

            wFiles = CType(e.Data.GetData(DataFormats.FileDrop), String())
            ' Only the first dropped file is used; the rest are ignored.
            Dim wFile = wFiles(0)
            SetNewProjectAudioFile(wFile)
        End If

    End Sub

    ''' <summary>
    ''' On a valid extension, stores the path in lblAddFile.Tag, which btnCreateNew_Click reads
    ''' later; on an invalid one, nothing is stored and any earlier file stays selected.
    ''' </summary>
    Public Sub SetNewProjectAudioFile(ByVal wFile As String)

        If Util.ValidAudioExtension(wFile) Then
            Me.lblAddFile.Text = "Add file: " & wFile
            Me.lblAddFile.Tag = wFile
            Me.lblAddFile.Visible = True
            ' Setting the name raises TextChanged, so the destination folder follows the audio
            ' file's name.
            TextBox1.Text = IO.Path.GetFileNameWithoutExtension(wFile)
        Else
            MsgBox("Invalid file extension: " & IO.Path.GetExtension(wFile), MsgBoxStyle.Exclamation, "Error")
        End If

    End Sub

    ''' <summary>
    ''' Only file drops get the Copy effect, so DragDrop is not raised for other data.
    ''' </summary>
    Private Sub frmEAMStartMenu_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub frmEAMStartMenu_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim wFile As String

        'Recent files
        Me.ListBox2.Items.Clear()
        For Each wFile In GlobalSettings.MRUList.Files
            Me.ListBox2.Items.Add(New MRUListItem(wFile))
        Next
        'Templates
        Me.ListBox1.Items.Clear()
        Me.ListBox1.Items.Add("2 Channels - No effects")
        ' Each subfolder of the template path is listed as a template by folder name, after the
        ' built-in entry at index 0, which btnCreateNew_Click treats as "no template".
        If IO.Directory.Exists(Util.GetAbsolutePath(GlobalSettings.ProjectsTemplatePath, False)) Then
            Dim wTemplates() As String
            wTemplates = IO.Directory.GetDirectories(Util.GetAbsolutePath(GlobalSettings.ProjectsTemplatePath, False))
            For Each wTemp As String In wTemplates
                Me.ListBox1.Items.Add(IO.Path.GetFileName(wTemp))
            Next
        End If
        If Me.ListBox1.Items.Count > 0 Then
            Try
                Dim wIndex = Me.ListBox1.FindStringExact("2 Voices + 2 Music")
                ' FindStringExact ignores case; without a match the built-in entry is selected.
                If wIndex = ListBox.NoMatches Then wIndex = 0
                Me.ListBox1.SelectedIndex = wIndex
            Catch ex As Exception
                Me.ListBox1.SelectedIndex = 0
            End Try
        End If

        Me.TextBox2.Text = Util.GetAbsolutePath(GlobalSettings.NewProjectsPath, False)

        ' The handler is called directly to append the name to the base path, e.g. base C:\Proj
        ' with name "Song" gives C:\Proj\Song when "Proj" differs from PrevText.
        Me.PrevText = Me.TextBox1.Text

        Me.TextBox1_TextChanged(Nothing, Nothing)

    End Sub

    Private Sub BtnBrowsePath_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnBrowsePath.Click
        Me.FolderBrowserDialog1.SelectedPath = Me.TextBox2.Text
        If Me.FolderBrowserDialog1.ShowDialog(Me) = DialogResult.OK Then
            ' The chosen folder becomes the parent and the current name is appended, so the last
            ' segment equals PrevText and later name edits replace it.
            Me.TextBox2.Text = Me.FolderBrowserDialog1.SelectedPath & "\" & LTrim(Me.TextBox1.Text)
        End If
    End Sub

    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            btnCreateNew_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        Dim strName = LTrim(Me.TextBox1.Text)

        Dim strFolderName = System.IO.Path.GetFileName(TextBox2.Text)

        ' Leaves PrevText unchanged when the path is empty.
        If TextBox2.Text = "" Then Exit Sub

        ' StrComp here is case-sensitive. Path C:\Proj\Song with PrevText "Song" and new name
        ' "Songs" gives C:\Proj\Songs; a hand-edited C:\Other does not match, giving
        ' C:\Other\Songs.
        If StrComp(strFolderName, Me.PrevText) = 0 Then
            'Name has not been edited manually
            TextBox2.Text = System.IO.Path.GetDirectoryName(Me.TextBox2.Text) & "\" & strName
        Else
            ' Avoids a doubled backslash when the path already ends with one.
            If Microsoft.VisualBasic.Right(TextBox2.Text, 1) <> "\" Then
                TextBox2.Text &= "\" & strName
            Else
                TextBox2.Text &= strName
            End If
        End If

        Me.PrevText = strName
    End Sub

    Private Sub btnCreateNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateNew.Click
        ' Only the file name is cleaned by FixFileName; the folder path is used as typed, trimmed.
        Dim wName = Util.FixFileName(Me.TextBox1.Text) & ".eamixer"

        Dim strPath As String = Trim(TextBox2.Text)     'Absolute path

        'Create or erase path
        If IO.Directory.Exists(strPath) Then
            ' DefaultButton2 makes No the default; Yes deletes the whole existing folder with its
            ' contents.
            If MsgBox("Path already exists. Overwrite project ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, "Create project") <> MsgBoxResult.Yes Then Exit Sub

            Try
                IO.Directory.Delete(strPath, True)
            Catch ex As Exception
                MsgBox("Error deleting previous project. Please select another path" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Error")
                Exit Sub
            End Try
        End If
        Try
            IO.Directory.CreateDirectory(strPath)
        Catch ex As UnauthorizedAccessException
            MsgBox("Error creating path (permission needed)" & vbNewLine & strPath, MsgBoxStyle.Critical)
            Exit Sub
        Catch ex As Exception
            MsgBox("Error creating path" & vbNewLine & strPath & vbNewLine & ex.Message, MsgBoxStyle.Critical)
            Exit Sub
        End Try

        Dim strFile As String = strPath & "\" & wName

        ' Index 0, or no selection, creates an empty project instead of copying a template.
        If ListBox1.SelectedIndex <> 0 AndAlso ListBox1.SelectedItem IsNot Nothing Then
            Dim wTempPath As String
            wTempPath = Util.GetAbsolutePath(GlobalSettings.ProjectsTemplatePath & "\" & ListBox1.SelectedItem.ToString, False)
            ' A template's project file must carry its folder's name, e.g. folder Band needs
            ' Band\Band.eamixer.
            Dim wTempFileName = System.IO.Path.GetFileName(wTempPath) & ".eamixer"

            'Check if template contains a file
            If IO.File.Exists(wTempPath & "\" & wTempFileName) = False Then
                MsgBox("Template is missing file: " & vbNewLine & wTempFileName, MsgBoxStyle.Critical, "Error")
                Exit Sub
            End If

            'Copy template folder to path
            Try
                ' Copies the template with overwrite, then renames its project file and FxData
                ' subfolder to the new name, e.g. Band.eamixer to Song.eamixer and FxData\Band to
                ' FxData\Song.
                My.Computer.FileSystem.CopyDirectory(wTempPath, strPath, True)
                Rename(strPath & "\" & wTempFileName, strPath & "\" & wName)
                Dim wFxPath = strPath & "\FxData\" & System.IO.Path.GetFileNameWithoutExtension(wTempFileName)
                If System.IO.Directory.Exists(wFxPath) Then
                    Rename(wFxPath, strPath & "\FxData\" & System.IO.Path.GetFileNameWithoutExtension(wName))
                End If
            Catch ex As Exception
                MsgBox("Error copying template files", MsgBoxStyle.Critical, "Error")
                Exit Sub
            End Try
            'Open project in place (from template path)
            frmMainObj.LoadProject(strPath & "\" & wName)
        Else

            'Create new project file
            Try
                ' Creates an empty file and closes it at once, releasing the handle before
                ' CreateNewProject gets the path.
                Dim wStream = System.IO.File.Create(strFile)
                wStream.Close()
            Catch ex As Exception
                MsgBox("Error creating project file" & vbNewLine & strFile & vbNewLine & ex.Message, MsgBoxStyle.Critical)
                Exit Sub
            End Try

            If frmMainObj.CreateNewProject(strFile, True) = False Then
                MsgBox("Error creating project (frmMain.CreateNewProject)")
                Exit Sub
            End If

        End If

        If chkVideo.Checked Then
            ' The form is hidden before the main form's add-video command runs.
            Me.Hide()
            frmMainObj.mnuAddVideo_Click(Me, Nothing)
        End If

        If Me.lblAddFile.Tag IsNot Nothing Then
            If frmMainObj.TrackEditor.Project IsNot Nothing Then

                Dim wProj = frmMainObj.TrackEditor.Project
                Dim wTrack_ID = 0

                Dim wFileInfo As AudioEngine.AudioFileInfo

                ' The first music channel found receives the audio file.
                For Each wAudioChannel As AudioChannel In wProj.AudioChannels
                    If wAudioChannel.IsMusicChannel Then
                        wTrack_ID = wAudioChannel.ID
                        Exit For
                    End If
                Next

                ' For an Integer, Nothing compares as 0, so a music channel whose ID is 0 also
                ' counts as not found and a new music track is added.
                If wTrack_ID = Nothing Then
                    wTrack_ID = wProj.Edit.Track.AddNewMusicTrack
                    wProj.AudioChannel(wTrack_ID).ChannelName = "Music"
                    wProj.AudioChannel(wTrack_ID).IsVideoAudio = True
                End If

                wFileInfo = New AudioEngine.AudioFileInfo(CType(Me.lblAddFile.Tag, String))
                ' The channel's event list is locked while the event is added at position 0 and
                ' unlocked afterwards.
                wProj.AudioChannel(wTrack_ID).AudioEngineEvents.LockEventList()
                wProj.Edit.Events.AddAudioEvent(wTrack_ID, 0, wFileInfo, False)
                wProj.AudioChannel(wTrack_ID).AudioEngineEvents.UnLockEventList()
                ' Moves the track to the top of the channel order.
                wProj.ChannelsOrder.Remove(wTrack_ID)
                wProj.ChannelsOrder.Insert(0, wTrack_ID)

                ' Both views are refreshed so the new track and event appear.
                wProj.RaiseEvent_UpdateTracksView(Me)
                wProj.RaiseEvent_UpdateEventsView(Me, -1)

            End If
        End If

        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The start menu closes after the open command returns, whatever the user picked there.
        frmMainObj.mnuOpen_Click(Nothing, Nothing)
        Me.Close()
    End Sub

    Private Sub ListBox2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox2.DoubleClick
        If Me.ListBox2.SelectedItem IsNot Nothing Then
            Dim wItem = CType(Me.ListBox2.SelectedItem, MRUListItem)
            ' Disabling and pumping messages shows the form as busy before the blocking load.
            Me.Enabled = False
            Application.DoEvents()
            frmMainObj.LoadProject(wItem.FilePath)
            ' Enabled again first: Mono does not close a disabled window.
            Me.Enabled = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking a template creates a project from it with the current name and path.
    ''' </summary>
    Private Sub ListBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        If Me.ListBox1.SelectedItem IsNot Nothing Then
            btnCreateNew_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        ' Enter in the path box also creates the project, as in the name box.
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            btnCreateNew_Click(Nothing, Nothing)
        End If
    End Sub

#End Region

End Class
