' Turns direct calls about channels into events, so that listeners can react to title-bar right
' clicks, selection, addition, removal and solo or mute changes without holding a reference to the
' caller. Each public method raises exactly one event, except MsgToProject, which raises
' ChannelSoloMuteChanged only for the two solo and mute messages and ignores every other message.
Option Explicit On
Option Strict On

Public Class Project_ChannelEventsHandler

    ''' <summary>
    ''' Stored by the constructor and not read anywhere in this class.
    ''' </summary>
    Public Project As ProjectClass

    Public Event Show_ChannelTitleBar_ContextMenu(ByVal ChannelID As Long)
    Public Event ChannelSelected(ByVal ChannelID As Long)
    Public Event ChannelAdded(ByVal ChannelID As Long)
    Public Event ChannelRemoved(ByVal ChannelObj As Object)
    Public Event ChannelSoloMuteChanged()

    Public Sub New(ByVal wProject As ProjectClass)
        Me.Project = wProject
    End Sub

    ''' <summary>
    ''' Sender, Par1 and Par2 are not read, and the raised event carries no channel ID.
    ''' </summary>
    Public Sub MsgToProject(ByVal Sender As Object, ByVal Msg As MsgToProjectENUM, ByVal Par1 As Object, ByVal Par2 As Object)

        Select Case Msg
            Case MsgToProjectENUM.ChannelSoloChanged, MsgToProjectENUM.ChannelMuteChanged
                RaiseEvent ChannelSoloMuteChanged()
        End Select

    End Sub


    Public Sub ChannelTitleBar_RightClick(ByVal ChannelID As Long)
        RaiseEvent Show_ChannelTitleBar_ContextMenu(ChannelID)
    End Sub

    Public Sub handlerChannelSelected(ByVal ChannelID As Long)
        RaiseEvent ChannelSelected(ChannelID)
    End Sub


    Public Sub RaiseEvent_ChannelAdded(ByVal ChannelID As Long)
        RaiseEvent ChannelAdded(ChannelID)
    End Sub

    Public Sub RaiseEvent_ChannelRemoved(ByVal ChannelObj As Object)
        RaiseEvent ChannelRemoved(ChannelObj)
    End Sub


End Class
