' Enums for an import: one event type and the music and voice channel modes.
Option Explicit On


Namespace Eam1Import
Friend Enum EventType_Enum
    waveEvent
End Enum

Friend Enum ChannelMode_Values
    Music
    Voice
End Enum

End Namespace
