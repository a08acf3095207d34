''' <summary>
''' Start screen shown while frmMain loads the settings, scans the effects and starts the audio
''' engine. frmMain reports each step through splashInterface and closes it when done.
''' </summary>
Public Class frmEAMSplash
    Implements splashInterface

    ''' <summary>
    ''' Startup blocks the message loop between steps, so the label is repainted at once.
    ''' </summary>
    Public Sub ChangeStatus(ByVal NewStatus As String) Implements splashInterface.ChangeStatus
        lblStatus.Text = NewStatus
        lblStatus.Refresh()
    End Sub

End Class
