' Copies selected MIDI events from a MIDI channel into MidiEvents and pastes them onto a MIDI
' channel, shifted so the earliest stored event lands on the target beat. Cutting works as in the
' audio clipboard: a single undo snapshot is taken before removal, and originals are removed by ID
' under lock after copying. Brush mode is not supported, and no edit-mode check is made.
Option Strict On
Option Explicit On

Imports System.Collections.Generic

Imports AudioEngine

Public Class Clipboard_MidiEvents
    Inherits ClipboardStorage_ParentClass

    Public MidiEvents As New List(Of MidiEvent)

    Public Sub New(ByVal ChannelID As Long)
        Me.ChannelID = ChannelID

        Me.Type = ClipboardType_Enum.MidiEvents
    End Sub

    Public Overloads Overrides Function CopySelectedEvents(ByVal Project As ProjectClass, _
                                        ByVal CutMode As Boolean) As Boolean
        Dim ChannelObj As MidiChannel = Project.MidiChannel(Me.ChannelID)
        Me.ChannelName = ChannelObj.ChannelName
        Me.ChannelType = ChannelType_Enum.Midi

        If Me.BrushCopyMode Then
            ' Brush-mode copying of MIDI events throws instead of copying.
            Throw New Exception("Implement Midi Brush mode copy")
        End If

        With ChannelObj.AudioEngineEvents

            Dim evt As MidiEvent

            For Each evt In .MidiEvents

                If evt.Selected Then
                    If CutMode Then
                        If Me.UndoState Is Nothing Then
                            Dim UnState As UndoState.UndoState_ParentClass = New UndoState.EventsCopy
                            UnState.SaveState(Project, Me.ChannelID)
                            Me.UndoState = UnState
                        End If
                    End If

                    Me.MidiEvents.Add(CType(evt.Clone, MidiEvent))
                End If
            Next

            Me.MidiEvents.Sort()

            If CutMode Then
                If Me.MidiEvents.Count > 0 Then
                    .LockEventList()

                    For Each e As MidiEvent In Me.MidiEvents
                        ' Removal happens after enumerating .MidiEvents so that list is not
                        ' modified mid-loop; it relies on clones keeping the original IDs.
                        .RemoveEvent(e.ID)
                    Next

                    .UnLockEventList()
                End If
            End If

            Return Me.MidiEvents.Count > 0
        End With
    End Function

    Public Overloads Overrides Function GetFirstEventBeatN() As Double
        Return Me.MidiEvents(0).BeatN
    End Function

    Public Overloads Overrides Function PasteAt(ByVal Project As ProjectClass, ByVal ChannelID As Long, ByVal BeatN As Double) As Boolean
        Dim ChannelObj As MidiChannel = Project.MidiChannel(ChannelID)

        ' Reading index 0 throws when the clipboard is empty. Events stored at 2 and 3 pasted at 8
        ' land at 8 and 9.
        Dim FirstEventBeatN As Double = Me.MidiEvents(0).BeatN

        ChannelObj.AudioEngineEvents.LockEventList()

        Dim m2 As MidiEvent

        For Each m1 As MidiEvent In Me.MidiEvents
            m2 = CType(m1.Clone, MidiEvent)

            m2.BeatN += BeatN - FirstEventBeatN
            ' CInt throws OverflowException once the counter exceeds the Integer range.
            m2.ID = CInt(Project.IDCounter)

            ' Events are added straight to the channel's MidiEvents list while it is locked.
            ChannelObj.AudioEngineEvents.MidiEvents.Add(m2)
        Next

        ChannelObj.AudioEngineEvents.UnLockEventList()

        Return True
    End Function

End Class
