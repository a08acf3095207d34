''' <summary>
''' Shown by the Record button when no channel is set for recording. GlobalModule keeps the one
''' open window in frmRecordHelpObj, so the reference is dropped when it closes.
''' </summary>
Public Class frmRecordHelp

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.Close()
    End Sub

    Private Sub frmRecordHelp_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Without this the Record button would bring a closed window forward instead of opening
        ' a new one.
        If frmRecordHelpObj Is Me Then frmRecordHelpObj = Nothing
    End Sub

End Class
