''' <summary>
''' Channel changes sent to a project: solo or mute changed.
''' </summary>
Public Enum MsgToProjectENUM
    ChannelSoloChanged
    ChannelMuteChanged
End Enum
