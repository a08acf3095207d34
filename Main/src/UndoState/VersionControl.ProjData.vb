Imports AudioEngine
Imports GUIControls

Namespace UndoState
    Public Enum UndoStateTypeENUM
        AuxList
        FxList
        SignalSettings
        Events
        Automation
        Track
        Video
        ''' <summary>
        ''' Fixed at 100, so ChannelCopy is 101 and MultipleChannels is 102, while the first seven
        ''' members run from 0 to 6.
        ''' </summary>
        ChannelSettings = 100
        ChannelCopy
        MultipleChannels
    End Enum

    ''' <summary>
    ''' TypeID of a SignalSettings undo step: which control of the channel strip changed, so that
    ''' repeated changes of one control fold into one step (the strip controllers pass the same
    ''' numbers).
    ''' </summary>
    Public Enum Audio_Channel_MixerSubSectionENUM
        Volume = 1
        Pan = 2
        Trim = 3
    End Enum

End Namespace
