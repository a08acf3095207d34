''' <summary>
''' A help topic in the topics panel: a Label that names the HTML page or the video it points at.
''' </summary>
Public Class ctrlHelpLabel
    Inherits System.Windows.Forms.Label

    ''' <summary>The topic's page, relative to My.Settings.HelpPath.</summary>
    Public Property HTMLFile As String

    ''' <summary>The topic's local video, relative to My.Settings.HelpPath; its description is in videos.txt.</summary>
    Public Property VideoFile As String

    ''' <summary>The topic's online video address.</summary>
    Public Property YouTubeVideoURL As String

End Class
