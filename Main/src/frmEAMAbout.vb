''' <summary>
''' About dialog that, when loaded, shows a fixed version string and the registration status; the OK
''' button closes it.
''' </summary>
Public NotInheritable Class frmEAMAbout

    Private Sub frmEAMAbout_Load(sender As Object, e As EventArgs) Handles Me.Load
        LabelVersion.Text = "Version: 2.1.2"
        ' A full version shows the registered user name; any other state shows a shareware notice.
        If CheckRegistrationClass.IsFullVersion Then
            Me.LabelUserName.Text = "Registered to: " & CheckRegistrationClass.UserName
        Else
            Me.LabelUserName.Text = "Shareware version"
        End If
    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
