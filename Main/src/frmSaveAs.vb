''' <summary>
''' Saves the project under a new name in a new project folder. The whole project folder (audio,
''' effects data, video snapshots, undo) is copied there, the project moves to the copy and is
''' saved as "name.eamixer", like a project that frmEAMStartMenu creates.
''' </summary>
Public Class frmSaveAs

    ''' <summary>
    ''' Must be set before the form loads, because Load reads its name and folder.
    ''' </summary>
    Public Project As ProjectClass

    Private Sub frmSaveAs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The new folder is proposed beside the current project folder.
        TextBox1.Text = Project.DisplayName
        TextBox2.Text = System.IO.Path.GetDirectoryName(Project.Paths.MainPath)
        UpdateNewPath()
    End Sub

    Private Sub TextBoxes_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged, TextBox2.TextChanged
        UpdateNewPath()
    End Sub

    ''' <summary>
    ''' The project folder is the parent folder plus the project name. Example: "C:\Projects" and
    ''' "Mix" give "C:\Projects\Mix\Mix.eamixer".
    ''' </summary>
    Private Function GetNewPath() As String
        Dim strFolder As String = Trim(TextBox2.Text)
        If Microsoft.VisualBasic.Right(strFolder, 1) = "\" Then strFolder = Microsoft.VisualBasic.Left(strFolder, strFolder.Length - 1)
        Return strFolder & "\" & Util.FixFileName(Trim(TextBox1.Text))
    End Function

    Private Sub UpdateNewPath()
        lblPath.Text = GetNewPath() & "\" & Util.FixFileName(Trim(TextBox1.Text)) & ".eamixer"
    End Sub

    Private Sub BtnBrowsePath_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnBrowsePath.Click
        Me.FolderBrowserDialog1.SelectedPath = Me.TextBox2.Text
        If Me.FolderBrowserDialog1.ShowDialog(Me) = DialogResult.OK Then
            Me.TextBox2.Text = Me.FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim wName As String = Util.FixFileName(Trim(TextBox1.Text))
        If wName = "" OrElse Trim(TextBox2.Text) = "" Then
            MsgBox("Please enter a project name and a folder", MsgBoxStyle.Exclamation, "Save as")
            Exit Sub
        End If

        Dim OldPath As String = Project.Paths.MainPath
        Dim OldAudioPath As String = Project.Paths.AudioPath
        Dim OldName As String = System.IO.Path.GetFileNameWithoutExtension(Project.FileName)
        Dim NewPath As String = GetNewPath()

        ' A folder inside the current project would be copied into itself.
        If StrComp(NewPath, OldPath, CompareMethod.Text) = 0 OrElse NewPath.StartsWith(OldPath & "\", StringComparison.OrdinalIgnoreCase) Then
            MsgBox("Please select a folder outside the current project folder", MsgBoxStyle.Exclamation, "Save as")
            Exit Sub
        End If
        ' An existing project is never overwritten here.
        If System.IO.Directory.Exists(NewPath) AndAlso System.IO.Directory.GetFileSystemEntries(NewPath).Length > 0 Then
            MsgBox("Path already exists. Please select another name or folder" & vbNewLine & NewPath, MsgBoxStyle.Exclamation, "Save as")
            Exit Sub
        End If

        Try
            My.Computer.FileSystem.CopyDirectory(OldPath, NewPath, False)
            ' The copied project file and its FxData subfolder take the new name, as for a
            ' template in frmEAMStartMenu. Saving below writes the new project file.
            If StrComp(OldName, wName, CompareMethod.Text) <> 0 Then
                If System.IO.File.Exists(NewPath & "\" & Project.FileName) Then System.IO.File.Delete(NewPath & "\" & Project.FileName)
                Dim wFxPath As String = NewPath & "\FxData\" & OldName
                If System.IO.Directory.Exists(wFxPath) AndAlso Not System.IO.Directory.Exists(NewPath & "\FxData\" & wName) Then
                    Rename(wFxPath, NewPath & "\FxData\" & wName)
                End If
            End If
        Catch ex As Exception
            MsgBox("Error copying project files" & vbNewLine & NewPath & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Save as")
            Exit Sub
        End Try

        If Not Project.SetProjectPath(NewPath, False) Then Exit Sub
        Project.FileName = wName & ".eamixer"

        ' Events that play a file of the old audio folder now play its copy, so the new project
        ' (and its clean up) does not depend on the old folder.
        For Each Chn As AudioChannel In Project.AudioChannels
            For Each wEvent As AudioEngine.WaveEventClass In Chn.AudioEngineEvents.EventsList
                If wEvent.FilePath IsNot Nothing AndAlso wEvent.FilePath.StartsWith(OldAudioPath & "\", StringComparison.OrdinalIgnoreCase) Then
                    wEvent.FilePath = Project.Paths.AudioPath & wEvent.FilePath.Substring(OldAudioPath.Length)
                End If
            Next
        Next

        If Not SaveFileManager.SaveProject(Project, False) Then
            MsgBox("Error saving project", MsgBoxStyle.Exclamation, "Error")
            Exit Sub
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
