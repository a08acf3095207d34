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

End Namespace
