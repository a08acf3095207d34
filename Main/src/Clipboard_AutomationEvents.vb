' Stores points copied from one automation lane of an audio or MIDI channel, with the lane's type,
' title, destination and controller number, and pastes them into a lane. CopySelectedEvents needs
' Automation_ID set beforehand. It copies either the selected points or, in brush mode, the points
' in the brush range framed by two interpolated boundary points. When cutting, it saves an undo
' snapshot and removes the copied points. PrepareToPaste and ClearPasteData manage a separate
' Paste_ copy of the lane description. Pasting must use the overload that takes an automation ID;
' it clears target points in the pasted span and then adds shifted clones.
Option Strict On
Option Explicit On
Imports System.Collections.Generic
Imports AudioEngine

Public Class Clipboard_AutomationEvents
    Inherits ClipboardStorage_ParentClass

    Public Automation_ID As Long
    Public Automation_Type As AutomationClass.AutomationType_ENUM
    Public Automation_Title As String
    Public Automation_DestinationID As Long
    Public Automation_MidiControllerNumber As Integer

    ''' <summary>
    ''' Written here only by PrepareToPaste and ClearPasteData; they hold the lane description
    ''' separately from the one CopySelectedEvents fills.
    ''' </summary>
    Public Paste_Automation_ID As Long
    Public Paste_Automation_Type As AutomationClass.AutomationType_ENUM
    Public Paste_Automation_Title As String
    Public Paste_Automation_DestinationID As Long
    Public Paste_Automation_MidiControllerNumber As Integer


    Public Points As New List(Of AutomationClass.AutomationPointClass)

    Public Sub New(ByVal ChannelID As Long)
        Me.ChannelID = ChannelID

        Type = ClipboardType_Enum.Automation
    End Sub

    Public Sub PrepareToPaste()
        Paste_Automation_ID = Automation_ID
        Paste_Automation_Type = Automation_Type
        Paste_Automation_Title = Automation_Title
        Paste_Automation_DestinationID = Automation_DestinationID
        Paste_Automation_MidiControllerNumber = Automation_MidiControllerNumber
    End Sub

    Public Sub ClearPasteData()
        ' -1 serves as the cleared ID; Paste_Automation_Type is left unchanged.
        Paste_Automation_ID = -1
        Paste_Automation_Title = ""
        Paste_Automation_DestinationID = 0
        Paste_Automation_MidiControllerNumber = 0
    End Sub

    Public Overloads Overrides Function CopySelectedEvents(ByVal Project As ProjectClass, ByVal CutMode As Boolean) As Boolean
        Dim Channel As Object


        ' The caller must set Automation_ID before copying; a value of 0 throws.
        If Automation_ID = 0 Then Throw New Exception("Automation ID is empty")

        Dim col As List(Of AutomationClass)

        ' The channel is looked up untyped and resolved by a type test; channels that are neither
        ' audio nor MIDI throw.
        Channel = Project.Channel(ChannelID)

        If TypeOf Channel Is AudioChannel Then
            ChannelName = CType(Channel, AudioChannel).ChannelName
            col = CType(Channel, AudioChannel).Automation
            ChannelType = ChannelType_Enum.Audio
        ElseIf TypeOf Channel Is MidiChannel Then
            ChannelName = CType(Channel, MidiChannel).ChannelName
            col = CType(Channel, MidiChannel).Automation
            ChannelType = ChannelType_Enum.Midi
        Else
            Throw New Exception("ChannelType not supported")
        End If

        Dim BrushPosition As GFTrackEventsCtrlParentClass.BrushAreaStruct
        ' The brush area is read only in brush mode; otherwise BrushPosition stays at its default
        ' and is never used.
        If BrushCopyMode Then
            BrushPosition = Project.ChannelBrushArea(ChannelID)
            If BrushPosition.Empty Then Return False
        End If

        Dim mode As GUIControls.GFTrackEditSettingsCtrl.EditModeENUM = CType(Channel, iChannelCommonProperties).EditMode
        ' Refuses Events and Locked modes, whereas audio copying refuses Auto and Locked.
        If mode = GUIControls.GFTrackEditSettingsCtrl.EditModeENUM.Events OrElse
            mode = GUIControls.GFTrackEditSettingsCtrl.EditModeENUM.Locked Then Return False

        Dim i As Integer
        For Each auto As AutomationClass In col
            If auto.ID = Automation_ID Then
                Automation_Type = auto.AutomationType
                Automation_Title = Project.Util.GetAutomationTitle(auto)
                Automation_DestinationID = auto.DestinationID
                Automation_MidiControllerNumber = auto.MidiControllerNumber

                ' Example in brush mode: lane points at 0, 2, 5 and 9 with a brush of 1–6 copy 2
                ' and 5. Boundary points at 1 and 6 are then added, giving 1, 2, 5, 6.
                For i = 1 To auto.Points.Count - 1
                    ''first point should not be copied
                    Dim p As AutomationClass.AutomationPointClass = auto.Points(i)

                    If BrushCopyMode Then
                        If p.BeatN >= BrushPosition.StartBeatN AndAlso p.BeatN <= BrushPosition.EndBeatN Then
                            Me.Points.Add(CType(p.Clone, AutomationClass.AutomationPointClass))
                        End If
                    Else
                        If p.Selected Then Me.Points.Add(CType(p.Clone, AutomationClass.AutomationPointClass))
                    End If
                Next

                ' In selection mode, the work ends once the matching lane has been handled.
                If Not BrushCopyMode Then Exit For

                Dim pointstart As New AutomationClass.AutomationPointClass
                pointstart.BeatN = BrushPosition.StartBeatN
                pointstart.Value = auto.GetValueAtPosition(BrushPosition.StartBeatN)
                ' Negative IDs -100 and -101 set the boundary points apart from the copied lane
                ' points.
                pointstart.ID = -100

                Dim pointend As New AutomationClass.AutomationPointClass
                pointend.BeatN = BrushPosition.EndBeatN
                pointend.Value = auto.GetValueAtPosition(BrushPosition.EndBeatN)
                pointend.ID = -101

                ' No start point is added when the brush starts at beat 0. The start point goes
                ' before the copied points and the end point after them.
                If BrushPosition.StartBeatN <> 0 Then Points.Insert(0, pointstart)
                Points.Add(pointend)

                Exit For
            End If
        Next

        ' Both operands are evaluated because And does not short-circuit. An existing UndoState is
        ' only retargeted to this lane and must be an UndoState.AutomationEvents, or the cast
        ' throws.
        If CutMode And Points.Count > 0 Then
            If Not UndoState Is Nothing Then
                CType(UndoState, UndoState.AutomationEvents).AutomationID = Automation_ID
            Else
                Dim state As New UndoState.AutomationEvents

                state.AutomationID = Automation_ID

                state.SaveState(Project, ChannelID)

                Me.UndoState = state

            End If

            ' Every copied point, including brush boundary points, is passed by ID to RemovePoint
            ' while the lane is locked.
            Dim auto As AutomationClass = CType(Channel, iChannelCommonProperties).GetAutomation(Automation_ID)

            auto.LockEventList()
            For Each e As AutomationClass.AutomationPointClass In Points
                Project.Edit.Automation.RemovePoint(auto, e.ID)
            Next
            auto.UnLockEventList()
        End If


        Return Points.Count > 0
    End Function

    ''' <summary>
    ''' Throws when no points were copied.
    ''' </summary>
    Public Overrides Function GetFirstEventBeatN() As Double
        Return Points(0).BeatN
    End Function

    ''' <summary>
    ''' The three-argument overload always throws; callers must pass the target automation ID.
    ''' </summary>
    Public Overloads Overrides Function PasteAt(ByVal Project As ProjectClass, ByVal ChannelID As Long, ByVal BeatN As Double) As Boolean
        Throw New Exception("Call PasteAt (AutomationID)")
    End Function

    ''' <summary>
    ''' LastEventBeatN is the end of the pasted span in target beats. Points at 4, 6 and 8 pasted at
    ''' 10 span 10–14 and land at 10, 12 and 14.
    ''' </summary>
    Public Overloads Function PasteAt(ByVal Project As ProjectClass, ByVal ChannelID As Long, ByVal BeatN As Double, ByVal AutomationID As Long) As Boolean
        Dim AudioEngineData As AutomationClass = Project.Util.GetAutomationObj(ChannelID, AutomationID)
        Dim FirstEventBeatN As Double
        Dim LastEventBeatN As Double

        Dim Newpoint As AutomationClass.AutomationPointClass

        FirstEventBeatN = Points(0).BeatN
        LastEventBeatN = Points(Points.Count - 1).BeatN - FirstEventBeatN + BeatN

        AudioEngineData.LockEventList()

        With AudioEngineData
            ''remove points that are in the area (except first and last)
            Dim RemoveStart As Integer = 0
            Dim RemoveEnd As Integer = 0
            Dim i As Integer
            ' The scan starts at index 1, so the target's first point is never removed.
            ' RemoveStart 0 means nothing was found.
            For i = 1 To .Points.Count - 1
                ' RemoveStart is the first index at or after BeatN and before the span end.
                ' RemoveEnd is the first index past the span end. With target points at 0, 9, 11,
                ' 13, 15 and a span of 10–14, RemoveStart is 2 and RemoveEnd is 4, so 11 and 13
                ' are removed. A point exactly at the span end is kept.
                If RemoveStart = 0 _
                    AndAlso .Points(i).BeatN >= BeatN And .Points(i).BeatN < LastEventBeatN Then
                    RemoveStart = i
                End If
                If .Points(i).BeatN > LastEventBeatN Then
                    RemoveEnd = i
                    Exit For
                End If
            Next

            If RemoveStart > 0 Then
                If RemoveEnd = 0 Then
                    ' With no point beyond the span, the lane's last point is kept because the
                    ' range stops before it.
                    RemoveEnd = .Points.Count - 1
                End If
                .Points.RemoveRange(RemoveStart, RemoveEnd - RemoveStart)
            End If

            For Each p As AutomationClass.AutomationPointClass In Points
                Newpoint = CType(p.Clone, AutomationClass.AutomationPointClass)

                ' Each pasted point takes a new ID from Project.IDCounter and is appended to the
                ' end of the lane's list; no reordering happens here.
                Newpoint.ID = Project.IDCounter
                Newpoint.BeatN += BeatN - FirstEventBeatN

                .Points.Add(Newpoint)
            Next
        End With

        AudioEngineData.UnLockEventList()
        Return True
    End Function

End Class
