''' <summary>
''' Progress window of Project.Util.CleanUp. Label1 shows the file being removed, Label2 the count
''' of audio files, and Label3/Label4 the number of removed video snapshots once there is one.
''' </summary>
Public Class frmCleanUp

    ''' <summary>
    ''' The user cannot close the window while the cleanup runs. The caller sets this before it
    ''' calls Close.
    ''' </summary>
    Public AllowClose As Boolean = False

    Private Sub frmCleanUp_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not AllowClose Then e.Cancel = True
    End Sub

End Class
