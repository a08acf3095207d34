' Defines the shared base for clipboard contents: the source channel's ID, name and kind, what
' kind of data is stored, whether the brush area is copied, and an undo snapshot taken when
' cutting. Each subclass fills and applies the stored data through three overridable operations.
Option Strict On
Option Explicit On


Imports AudioEngine


Public MustInherit Class ClipboardStorage_ParentClass

    Public ChannelID As Long
    Public ChannelOrder As Integer
    Public ChannelName As String
    Public ChannelType As ChannelType_Enum
    Public Paste As Boolean
    Public Type As ClipboardType_Enum
    ''' <summary>
    ''' False means copying follows each item's Selected flag; True means the subclasses copy what
    ''' lies inside the channel's brush area instead.
    ''' </summary>
    Public BrushCopyMode As Boolean = False

    Public UndoState As UndoState.UndoState_ParentClass


    Public Enum ClipboardType_Enum
        AudioEvents
        MidiEvents
        Automation
    End Enum

    Public Enum ChannelType_Enum
        Audio
        Midi
    End Enum

    Public MustOverride Overloads Function GetFirstEventBeatN() As Double
    Public MustOverride Overloads Function CopySelectedEvents(ByVal Project As ProjectClass, ByVal CutMode As Boolean) As Boolean
    Public MustOverride Overloads Function PasteAt(ByVal Project As ProjectClass, ByVal ChannelID As Long, ByVal BeatN As Double) As Boolean

End Class
