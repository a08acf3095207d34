''' <summary>
''' Encode window: a source video (or still picture), a sound file, an output file and a WM profile.
''' Start hands the work to WriteVideoFile, which a derived form overrides.
''' </summary>
Public Class frmVideoMix

    Public Pars As vtParameters

    ''' <summary>
    ''' Must be called before the form is shown for the browse, auto-start and close options to take
    ''' effect.
    ''' </summary>
    Public Sub LoadParameters(ByVal Pars As vtParameters)
        With Pars.EncodeOptions
            txtSourceVideo.Text = .SourceVideo
            txtSourceAudio.Text = .SourceAudio
            txtOutputVideo.Text = .OutputFile
            ' The sources stay fixed; the output can still be chosen with its browse button.
            If .ReadOnlyTextBoxes Then
                txtSourceVideo.ReadOnly = True
                txtSourceAudio.ReadOnly = True
                txtOutputVideo.ReadOnly = True
                btnBrowseVideo.Enabled = False
                btnBrowseAudio.Enabled = False
            End If
        End With
        Me.Pars = Pars
    End Sub

    ''' <summary>
    ''' Returns False when nothing was started, True once an encode has run (or failed with a
    ''' message).
    ''' </summary>
    Protected Overridable Function WriteVideoFile() As Boolean
        Return False
    End Function

    Protected Overridable Function btnPreviewCall() As Boolean
        Return False
    End Function

    Private Sub frmVideoMix_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Profiles come from "{AppExe}\WM Profiles\*.prx", in file name order; the first is selected.
        If WMUtil.Init() AndAlso WMUtil.ProfileList IsNot Nothing Then
            For Each p As WMUtil.ProfileContainer In WMUtil.ProfileList
                listProfiles.Items.Add(p)
            Next
            If listProfiles.Items.Count > 0 Then listProfiles.SelectedIndex = 0
        End If
    End Sub

    Private Sub frmVideoMix_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If Pars Is Nothing Then
            Exit Sub
        End If

        With Pars.EncodeOptions
            If .BrowseOutputFileOnLoad Then
                BrowseOutputFile()
            End If
            If .StartWhenLoaded Then
                btnStart_Click(Nothing, Nothing)
            End If
        End With
    End Sub

    Private Sub frmVideoMix_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        WMUtil.Free()
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        If Not System.IO.File.Exists(txtSourceVideo.Text) Then
            MsgBox("Source video doesn't exist", MsgBoxStyle.Critical)
            Exit Sub
        End If

        If Not System.IO.File.Exists(txtSourceAudio.Text) Then
            MsgBox("Source audio doesn't exist", MsgBoxStyle.Critical)
            Exit Sub
        End If

        If txtOutputVideo.Text = "" Then
            MsgBox("Please choose an output file", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' DoEvents in the encode loop still processes clicks, so a second start is blocked.
        btnStart.Enabled = False
        listProfiles.Enabled = False
        Dim Finished As Boolean = WriteVideoFile()
        btnStart.Enabled = True
        listProfiles.Enabled = True

        If Finished AndAlso Pars IsNot Nothing AndAlso Pars.EncodeOptions.CloseWhenFinished Then
            Me.Close()
        End If
    End Sub

    Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        btnPreviewCall()
    End Sub

    Private Sub btnBrowseVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseVideo.Click
        Dim dlg As New OpenFileDialog
        dlg.Filter = "Video and picture files|*.avi;*.wmv;*.bmp;*.jpg;*.png|All files|*.*"
        If dlg.ShowDialog(Me) = DialogResult.OK Then txtSourceVideo.Text = dlg.FileName
    End Sub

    Private Sub btnBrowseAudio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseAudio.Click
        Dim dlg As New OpenFileDialog
        dlg.Filter = "Audio files|*.wav;*.mp3;*.wma|All files|*.*"
        If dlg.ShowDialog(Me) = DialogResult.OK Then txtSourceAudio.Text = dlg.FileName
    End Sub

    Private Sub btnBrowseOutput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseOutput.Click
        BrowseOutputFile()
    End Sub

    Private Sub BrowseOutputFile()
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Windows Media Video|*.wmv|All files|*.*"
        dlg.DefaultExt = "wmv"
        dlg.FileName = txtOutputVideo.Text
        If dlg.ShowDialog(Me) = DialogResult.OK Then txtOutputVideo.Text = dlg.FileName
    End Sub

End Class
