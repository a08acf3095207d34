''' <summary>
''' Members take 0, 1 and 2 in this order, so inserting one renumbers the later members.
''' </summary>
Public Enum UndoStateTypeENUM
    AuxList
    FxList
    SignalSettings
    ''' <summary>
    ''' Same value as the host's own ChannelSettings undo type, so a conversion between the two keeps it.
    ''' </summary>
    ChannelSettings = 100
End Enum
