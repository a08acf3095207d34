''' <summary>
''' Groups the event, automation and track editors, each built on the same ProjectClass. Through
''' UpdateEventsView, callers can ask any listener of evUpdateEventsView to refresh a channel's
''' events view.
''' </summary>
Public Class EditClass
    Inherits EditParentClass
    Public Events As EditEventsClass
    Public Automation As EditAutomationClass
    Public Track As EditTrackClass

    Event evUpdateEventsView(Sender As Object, ByVal ChannelID As Long)
    Public Sub UpdateEventsView(Sender As Object, ByVal ChannelID As Long)
        RaiseEvent evUpdateEventsView(Sender, ChannelID)
    End Sub

    Public Sub New(ByVal wProject As ProjectClass)
        Project = wProject
        Events = New EditEventsClass(wProject)
        Automation = New EditAutomationClass(wProject)
        Track = New EditTrackClass(wProject)
    End Sub
End Class
