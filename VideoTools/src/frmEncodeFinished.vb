''' <summary>
''' Dialog shown when an encode finishes. It plays the system asterisk sound and preloads its
''' checkbox from the parameters' encode options. On OK it opens the video file if the box is
''' checked, stores the checkbox state in the parameters' result and closes with OK.
''' </summary>
Public Class frmEncodeFinished
    Public Pars As vtParameters
    Public VideoFile As String
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If CheckBox1.Checked Then
            ' Mono's shell start opens no files on Linux, so there xdg-open opens it.
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                Process.Start("xdg-open", """" & VideoFile & """")
            Else
                Process.Start(VideoFile)
            End If
        End If

        ' Pars may be unset; without it the choice is not recorded anywhere.
        If Not (Pars Is Nothing) Then
            Pars.Result.OptionPlayVideoFile = CheckBox1.Checked
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub


    Private Sub frmEncodeFinished_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        If Not (Pars Is Nothing) Then
            CheckBox1.Checked = Pars.EncodeOptions.OptionPlayVideoFile
        End If
        Media.SystemSounds.Asterisk.Play()
    End Sub

End Class
