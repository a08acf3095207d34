' Holds copies of audio (wave) events taken from one audio channel and puts them back at a chosen
' beat. CopySelectedEvents fills AudioEvents from events flagged Selected or, in brush mode, from
' the channel's brush area, splitting events that cross its edges. When cutting, it saves an undo
' snapshot and then removes the originals. PasteAt clones each stored event with a new ID and
' shifts all of them by the same offset, so the first stored event lands on the target beat.
' Channel event edits are made between LockEventList and UnLockEventList.
Option Strict On
Option Explicit On

Imports System.Collections.Generic

Imports AudioEngine

Public Class Clipboard_AudioEvents
    Inherits ClipboardStorage_ParentClass

    ''' <summary>
    ''' Sorted with the event type's own ordering after each copy; GetFirstEventBeatN and PasteAt
    ''' both take index 0 as the anchor.
    ''' </summary>
    Public AudioEvents As New List(Of WaveEventClass)

    Public Sub New(ByVal ChannelID As Long)
        Me.ChannelID = ChannelID

        Type = ClipboardType_Enum.AudioEvents
    End Sub

    ''' <summary>
    ''' Reads index 0 without a check, so it throws when nothing was copied.
    ''' </summary>
    Public Overloads Overrides Function GetFirstEventBeatN() As Double
        Return AudioEvents(0).BeatPos
    End Function

    ''' <summary>
    ''' Collects clones of every event overlapping the brush area into a work list. It then
    ''' processes the list one event per pass, restarting the scan after each change because the
    ''' list being enumerated was modified. Events wholly inside the area move to AudioEvents, and
    ''' events crossing an edge are split there.
    ''' </summary>
    Private Function BrushCopySelectedEvents(ByVal Project As ProjectClass, ByVal chn As AudioChannel, ByVal CutMode As Boolean) As Boolean
        Dim MidiClock As MidiClock = Project.AudioEngine.MidiClock

        Dim BrushPosition As GFTrackEventsCtrlParentClass.BrushAreaStruct
        BrushPosition = Project.ChannelBrushArea(chn.ID)
        ' With no brush area, nothing is copied and False is returned.
        If BrushPosition.Empty Then Return False

        Dim eventstobesplit As New List(Of WaveEventClass)
        Dim eventstobesplit2 As New List(Of WaveEventClass)
        Dim eventstobecopied As New List(Of WaveEventClass)

        Dim FoundSelection As Boolean = False

        With chn.AudioEngineEvents
            'first collect what events are in the selection, make a copy of all events and when we find what we want
            'we remove them from the temp list. We need to remove them, so when we assign e2 we dont run into it again
            'and endless loop.

            .LockEventList()

            Dim e As WaveEventClass
            For Each e In .EventsList
                ' Overlap test: the event starts before the area end and ends after the area
                ' start. For an area of 4–8, an event from 2 to 5 qualifies, but one from 8 to 10
                ' does not, because 8 is not less than 8.
                If e.BeatPos < BrushPosition.EndBeatN AndAlso e.GetEndBeatN(MidiClock, 0) > BrushPosition.StartBeatN Then
                    eventstobecopied.Add(CType(e.Clone, WaveEventClass))
                    FoundSelection = True
                End If
            Next

            Dim loopprotect As Integer = 0

            Dim FoundEvent As Boolean
            ' Passes repeat until one finds nothing left to copy or split.
            Do
                FoundEvent = False

                Dim e2 As WaveEventClass

                For Each e2 In eventstobecopied
                    ' The end is rounded to four decimals so a tiny floating error does not push
                    ' an event outside the area. For example, 8.00000003 rounds to 8.0000, which
                    ' passes the test against an area end of 8.
                    Dim endpos As Double = Math.Round(e2.GetEndBeatN(MidiClock, 0), 4)
                    If e2.BeatPos >= BrushPosition.StartBeatN AndAlso endpos <= BrushPosition.EndBeatN Then
                        'Copy event straight away
                        AudioEvents.Add(e2)
                        eventstobecopied.Remove(e2)
                        FoundEvent = True
                        Exit For
                    ElseIf endpos - e2.BeatPos > 0.0000001 AndAlso
                        e2.BeatPos < BrushPosition.EndBeatN AndAlso
                        endpos > BrushPosition.StartBeatN Then

                        ' The event starts before the area, so it is split at the area start. The
                        ' piece returned in newevent replaces e2 in the work list, and e2 is
                        ' recorded so it is not split at the start again. Events with lengths of
                        ' 1e-7 beats or less never reach this branch.
                        If e2.BeatPos < BrushPosition.StartBeatN AndAlso Not eventstobesplit.Contains(e2) Then
                            Dim newevent As WaveEventClass = Nothing
                            If Project.Edit.Events.SplitEventManual(BrushPosition.StartBeatN, e2, newevent, 0.0001) Then
                                eventstobecopied.Remove(e2)
                                eventstobecopied.Add(newevent)

                                eventstobesplit.Add(e2)
                                FoundEvent = True
                                Exit For
                            End If
                        ElseIf Not eventstobesplit2.Contains(e2) Then
                            ' Otherwise the event runs past the area end and is split there. e2
                            ' stays in the work list and is recorded in the second list, so it is
                            ' split at the end only once.
                            Dim newevent As WaveEventClass = Nothing
                            If Project.Edit.Events.SplitEventManual(BrushPosition.EndBeatN, e2, newevent, 0.0001) Then
                                eventstobesplit2.Add(e2)
                                FoundEvent = True
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' Caps the work at 10000 passes. When the cap is reached, an error is shown, the
                ' list is unlocked, Clipboard is cleared and False is returned.
                loopprotect += 1
                If loopprotect > 10000 Then
                    MsgBox("Error copying events", MsgBoxStyle.Exclamation, "Easy audio mixer")
                    .UnLockEventList()
                    Clipboard.Clear()
                    Return False
                End If

            Loop While FoundEvent

            .UnLockEventList()
        End With

        ' Cutting in brush mode snapshots undo state first, then removes the whole brush range
        ' from the channel while the list is locked.
        If FoundSelection = True Then
            If CutMode Then
                Dim FirstState As UndoState.UndoState_ParentClass = New UndoState.EventsCopy
                FirstState.SaveState(Project, Me.ChannelID)
                Me.UndoState = FirstState

                chn.AudioEngineEvents.LockEventList()

                Project.Edit.Events.Brush_RemoveEvents(chn.ID, BrushPosition.StartBeatN, BrushPosition.EndBeatN)

                chn.AudioEngineEvents.UnLockEventList()
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns False without copying when the channel's edit mode is Auto or Locked. In brush mode,
    ''' the result depends only on whether AudioEvents ended up non-empty.
    ''' </summary>
    Public Overrides Function CopySelectedEvents(ByVal Project As ProjectClass, _
                                        ByVal CutMode As Boolean) As Boolean
        Dim ChannelObj As AudioChannel = Project.AudioChannel(Me.ChannelID)
        Me.ChannelName = ChannelObj.ChannelName
        Me.ChannelType = ChannelType_Enum.Audio

        Dim mode As GUIControls.GFTrackEditSettingsCtrl.EditModeENUM = CType(ChannelObj, iChannelCommonProperties).EditMode
        If mode = GUIControls.GFTrackEditSettingsCtrl.EditModeENUM.Auto OrElse
            mode = GUIControls.GFTrackEditSettingsCtrl.EditModeENUM.Locked Then Return False

        If Me.BrushCopyMode Then
            BrushCopySelectedEvents(Project, ChannelObj, CutMode)

            AudioEvents.Sort()
            Return AudioEvents.Count > 0
        End If

        With ChannelObj.AudioEngineEvents

            Dim evt As WaveEventClass

            For Each evt In .EventsList

                If evt.Selected Then
                    If CutMode Then
                        ' The undo snapshot is taken once, only when cutting and only when at
                        ' least one event is selected, and before any removal.
                        If Me.UndoState Is Nothing Then
                            Dim UnState As UndoState.UndoState_ParentClass = New UndoState.EventsCopy
                            UnState.SaveState(Project, Me.ChannelID)
                            Me.UndoState = UnState
                        End If
                    End If

                    Me.AudioEvents.Add(CType(evt.Clone, WaveEventClass))
                End If
            Next

            Me.AudioEvents.Sort()

            If CutMode Then
                If Me.AudioEvents.Count > 0 Then
                    .LockEventList()

                    ' Removal happens after the loop over EventsList, so that list is not changed
                    ' while it is being enumerated. It relies on each clone carrying the original
                    ' event's ID.
                    For Each e As WaveEventClass In Me.AudioEvents
                        .RemoveEvent(e.ID)
                    Next

                    .UnLockEventList()
                End If
            End If

            Return Me.AudioEvents.Count > 0
        End With
    End Function

    ''' <summary>
    ''' Shifts every event by BeatN minus the first stored BeatPos. For example, events stored at 4
    ''' and 6 pasted at 10 land at 10 and 12. Each pasted event takes a new ID from
    ''' Project.IDCounter. It throws if the clipboard is empty and otherwise returns True.
    ''' </summary>
    Public Overrides Function PasteAt(ByVal Project As ProjectClass, ByVal ChannelID As Long, ByVal BeatN As Double) As Boolean
        Dim ChannelObj As AudioChannel = Project.AudioChannel(ChannelID)

        ChannelObj.AudioEngineEvents.LockEventList()

        Dim FirstEventBeatN As Double = Me.AudioEvents(0).BeatPos

        Dim e2 As WaveEventClass

        For Each e1 As WaveEventClass In Me.AudioEvents
            e2 = CType(e1.Clone, WaveEventClass)


            e2.ID = Project.IDCounter
            e2.BeatPos += BeatN - FirstEventBeatN

            ChannelObj.AudioEngineEvents.AddEvent(e2)
        Next

        ChannelObj.AudioEngineEvents.UnLockEventList()

        Return True
    End Function

End Class
