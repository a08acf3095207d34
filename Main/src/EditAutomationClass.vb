' Turns normalized 0..1 automation values into display units and captions, creates and removes
' automation lanes on audio and MIDI channels, and edits their points by selecting, deleting,
' moving, and clip-style moving or copying. Each lane keeps two fixed points at indices 0 and 1,
' which are seeded from the channel's current setting when the lane is created. The removal and
' rebuild methods scan from index 2, so those two points are never deleted and stay at the front
' of the list. The caption builder relies on the two converter functions, and the brush removal
' relies on the points being ordered by beat.
Imports Util = Main.Util
Public Class EditAutomationClass
    Inherits EditParentClass

    Public Sub New(ByVal wProject As ProjectClass)
        Project = wProject
    End Sub
    ''' <summary>
    ''' Builds the caption from the per-type converters. Volume on an audio channel reads in dB
    ''' (value 0.5 gives -6.0 dB) and on a MIDI channel as 0..127. Trim and send always read in dB,
    ''' velocity reads as a percentage of value×300, and any other type shows the raw number.
    ''' </summary>
    Public Function GetAutomationValueCaption(Auto As AudioEngine.AutomationClass, ByVal Value As Double) As String
        If Auto.AutomationType = AudioEngine.AutomationClass.AutomationType_ENUM.Volume Then

            If Auto.OwnerISAudioChannel Then
                Return Format(Audio_AutomationToValue(Auto.AutomationType, Value), "#0.0") & " dB"
            Else
                Return Format(MIDI_AutomationToValue(Auto.AutomationType, Value), "#0")
            End If
        End If
        If Auto.AutomationType = AudioEngine.AutomationClass.AutomationType_ENUM.Trim Then
            Return Format(Audio_AutomationToValue(Auto.AutomationType, Value), "#0.0") & " dB"
        End If
        If Auto.AutomationType = AudioEngine.AutomationClass.AutomationType_ENUM.Send Then
            Return Format(Audio_AutomationToValue(Auto.AutomationType, Value), "#0.0") & " dB"
        End If
        If Auto.AutomationType = AudioEngine.AutomationClass.AutomationType_ENUM.Pan Or Auto.AutomationType = AudioEngine.AutomationClass.AutomationType_ENUM.SendPan Then
            Dim TmpValue As Integer
            If Auto.OwnerISAudioChannel Then
                ' Audio pan maps 0..1 to 0..200, with 100 as center. Assigning to the Integer
                ' rounds, so a value of 0.25 gives 50 and the caption "50% R".
                TmpValue = (((Audio_AutomationToValue(Auto.AutomationType, Value) + 1) * 100))
            Else
                'MIDI
                TmpValue = MIDI_AutomationToValue(Auto.AutomationType, Value) / 127 * 200
            End If

            ' Below 100 reads as right and above 100 as left, and the distance from 100 is the
            ' percentage shown. Exactly 100 is Center.
            If TmpValue < 100 Then
                Return CStr(100 - TmpValue) & "% R"
            Else
                If TmpValue > 100 Then
                    Return CStr(TmpValue - 100) & "% L"
                Else
                    Return "Center"
                End If
            End If
        End If
        If Auto.AutomationType = AudioEngine.AutomationClass.AutomationType_ENUM.Velocity Then
            Return Format(MIDI_AutomationToValue(Auto.AutomationType, Value), "#0.0") & "%"
        End If
        Return CStr(Value)
    End Function
    Public Sub SelectPoints(auto As AudioEngine.AutomationClass, ByVal StartTime As Double, ByVal EndTime As Double, ClearOutOfScopeEvents As Boolean)
        pvSetPointsStatus(auto, StartTime, EndTime, ClearOutOfScopeEvents, True)
    End Sub
    Public Sub UnSelectPoints(auto As AudioEngine.AutomationClass, ByVal StartTime As Double, ByVal EndTime As Double, ClearOutOfScopeEvents As Boolean)
        pvSetPointsStatus(auto, StartTime, EndTime, ClearOutOfScopeEvents, False)
    End Sub
    Private Sub pvSetPointsStatus(auto As AudioEngine.AutomationClass, ByVal StartTime As Double, ByVal EndTime As Double, ClearOutOfScopeEvents As Boolean, ByVal Selected As Boolean)
        ' Points(0) is tested as the lane start at time 0 and Points(1) as the project end, not by
        ' their BeatN. Outside the range a point keeps its current state unless
        ' ClearOutOfScopeEvents is set, in which case it is cleared.
        If StartTime <= 0 Then auto.Points(0).Selected = Selected Else auto.Points(0).Selected = auto.Points(0).Selected And Not ClearOutOfScopeEvents
        Dim ProjectEnd As Double = Project.Util.GetProjectLength
        If StartTime <= ProjectEnd And EndTime >= ProjectEnd Then auto.Points(1).Selected = Selected Else auto.Points(1).Selected = auto.Points(1).Selected And Not ClearOutOfScopeEvents
        Dim PointTime As Double
        For PointN = 2 To auto.Points.Count - 1
            PointTime = auto.Points(PointN).BeatN
            ' The range is inclusive at both ends: with a range of 4..8, points at 4 and at 8 are
            ' both changed.
            If PointTime >= StartTime And PointTime <= EndTime Then
                auto.Points(PointN).Selected = Selected
            Else
                auto.Points(PointN).Selected = auto.Points(PointN).Selected And Not ClearOutOfScopeEvents
            End If
        Next
    End Sub
    ''' <summary>
    ''' Maps a 0..1 value to audio units. Volume uses a log curve in dB (1.0 gives +6.0, 0.5 gives
    ''' -6.0), pan maps to -1..+1, trim to -20..+20 dB and send to -42..+6 dB. Types not listed fall
    ''' out of the Select and return the Double default of 0.
    ''' </summary>
    Public Function Audio_AutomationToValue(AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM, ByVal AutomationValue As Double) As Double
        Select Case AutomationType
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Volume
                Return Math.Round(Math.Log10(AutomationValue) * 40 + 6, 1)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Pan, AudioEngine.AutomationClass.AutomationType_ENUM.SendPan
                Return AutomationValue * 2 - 1
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Trim
                Return Math.Round(AutomationValue * 40 - 20, 1)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Send
                Return Math.Round(AutomationValue * 48 - 42, 1)
        End Select
    End Function
    ''' <summary>
    ''' Uses the MIDI scales: volume 0..127, velocity 0..300, and pan truncated to a whole number in
    ''' 0..127. Any other type falls back to the audio mapping.
    ''' </summary>
    Public Function MIDI_AutomationToValue(AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM, ByVal AutomationValue As Double) As Double
        Select Case AutomationType
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Volume
                Return Math.Round(AutomationValue * 127, 1)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Velocity
                Return Math.Round(AutomationValue * 300, 1)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Pan
                Return Int(AutomationValue * 127)
            Case Else
                Return Audio_AutomationToValue(AutomationType, AutomationValue)
        End Select
    End Function
    ''' <summary>
    ''' Creates a lane whose two fixed points both hold the channel's current value, so adding a
    ''' lane starts flat at the existing setting. Returns Nothing when the channel is neither an
    ''' audio nor a MIDI channel.
    ''' </summary>
    Public Function AddAutomationToChannel(ChannelID As Long, AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM, ByVal DestinationID As Long, ByVal Extradata As Integer) As AudioEngine.AutomationClass

        Dim TmpChannel = Project.Channel(ChannelID)
        If TypeOf TmpChannel Is AudioChannel Then
            Dim Channel As AudioChannel = CType(TmpChannel, AudioChannel)
            Dim Auto As New AudioEngine.AutomationClass(Project.IDCounter, Project.IDCounter)
            Auto.ID = Project.IDCounter
            Auto.AutomationType = AutomationType
            Auto.DestinationID = DestinationID
            Auto.ParameterIndex = Extradata
            Auto.OwnerISAudioChannel = True
            Dim DefaultValue As Double
            Select Case AutomationType

                Case AudioEngine.AutomationClass.AutomationType_ENUM.Volume
                    ' Inverse of the dB curve in Audio_AutomationToValue: a channel at 0 dB gives
                    ' 10^(-6/40) ≈ 0.7079, which maps back to 0.0 dB.
                    DefaultValue = Math.Round(Math.Pow(10, (Channel.Volume - 6) / 40), 4) 'Convert in log scale
                Case AudioEngine.AutomationClass.AutomationType_ENUM.Pan
                    ' Channel pan -1 becomes 1.0 and +1 becomes 0.0, with center at 0.5.
                    DefaultValue = 1.0# - ((Channel.Pan + 1) / 2)
                Case AudioEngine.AutomationClass.AutomationType_ENUM.Trim
                    DefaultValue = Math.Round((Channel.Trim + 20) / 40, 4)
                Case AudioEngine.AutomationClass.AutomationType_ENUM.Send
                    ' Inverse of the send mapping: a send level of -18 dB gives (-18+42)/48 = 0.5.
                    DefaultValue = Math.Round((Channel.GetSend(DestinationID).Level + 42) / 48, 4)
                Case AudioEngine.AutomationClass.AutomationType_ENUM.SendPan
                    DefaultValue = 1 - ((Channel.GetSend(DestinationID).Pan + 1) / 2)
            End Select
            Auto.Points(0).Value = DefaultValue
            Auto.Points(1).Value = DefaultValue

            Channel.AudioEngineChannel.Automation_Add(Auto)
            Return Auto

        End If
        If TypeOf TmpChannel Is MidiChannel Then
            Dim Channel As MidiChannel = CType(TmpChannel, MidiChannel)
            Dim Auto As New AudioEngine.AutomationClass(Project.IDCounter, Project.IDCounter)
            Auto.AutomationType = AutomationType
            Auto.DestinationID = DestinationID
            Auto.ParameterIndex = Extradata
            Auto.OwnerISAudioChannel = False
            Dim DefaultValue As Double
            Select Case AutomationType
                Case AudioEngine.AutomationClass.AutomationType_ENUM.Volume
                    ' MIDI volume and pan are held as 0..127, so dividing by 127 gives the 0..1
                    ' lane value. Velocity is used as it stands.
                    DefaultValue = (Channel.Volume / 127)
                Case AudioEngine.AutomationClass.AutomationType_ENUM.Pan
                    DefaultValue = (Channel.Pan / 127)
                Case AudioEngine.AutomationClass.AutomationType_ENUM.Velocity
                    DefaultValue = Channel.Velocity
            End Select
            Auto.Points(0).Value = DefaultValue
            Auto.Points(1).Value = DefaultValue
            Channel.AudioEngineChannel.Automation_Add(Auto)
            Return Auto
        End If
    End Function
    ''' <summary>
    ''' Resolves the ID to its automation object and delegates to the overload below.
    ''' </summary>
    Public Sub RemoveAutomationFromChannel(ChannelID As Long, AutoID As Long)
        Dim Auto As AudioEngine.AutomationClass = Project.Util.GetAutomationObj(ChannelID, AutoID)
        RemoveAutomationFromChannel(ChannelID, Auto)
    End Sub
    Public Sub RemoveAutomationFromChannel(ChannelID As Long, Auto As AudioEngine.AutomationClass)
        Dim TmpChannel = Project.Channel(ChannelID)
        ' Only audio and MIDI channels own lanes, so any other channel type is left untouched.
        If TypeOf TmpChannel Is AudioChannel Then CType(TmpChannel, AudioChannel).AudioEngineChannel.Automation_Remove(Auto)
        If TypeOf TmpChannel Is MidiChannel Then CType(TmpChannel, MidiChannel).AudioEngineChannel.Automation_Remove(Auto)
    End Sub
    Public Sub AddPoint(ByVal auto As AudioEngine.AutomationClass, ByVal BeatN As Double, ByVal Value As Double)
        ' The value is clamped to 0..1 and the point gets a fresh ID from Project.IDCounter. The
        ' point is appended at the end of the list.
        auto.Points.Add(New AudioEngine.AutomationClass.AutomationPointClass(BeatN, Util.FixBound(Value, 0.0, 1.0), Project.IDCounter))
    End Sub
    Public Sub RemovePoint(ByVal auto As AudioEngine.AutomationClass, PointID As Long)
        ' Starts at index 2 so the fixed boundary points can't be removed. Exit For is needed
        ' because the list has just shrunk under the loop.
        For Ev_N = 2 To auto.Points.Count - 1
            Dim Ev = auto.Points(Ev_N)
            If Ev.ID = PointID Then
                auto.Points.Remove(Ev)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Deletes points whose beat lies in StartBeatN..EndBeatN inclusive and reports whether any
    ''' were removed. After each removal the scan restarts at the same index, because the next point
    ''' has slid into it. The first point beyond EndBeatN ends the whole scan, which depends on the
    ''' points being ordered by beat.
    ''' </summary>
    Public Function Brush_RemoveEvents(ByVal auto As AudioEngine.AutomationClass, ByVal StartBeatN As Double, ByVal EndBeatN As Double) As Boolean
        Dim StartN As Integer
        Dim Found As Boolean = False
        StartN = 2
        Dim TmpPoint As AudioEngine.AutomationClass.AutomationPointClass
        Dim Restart As Boolean
        With auto
            Do
                Restart = False
                For Ev_N = StartN To .Points.Count - 1
                    TmpPoint = .Points(Ev_N)
                    If TmpPoint.BeatN >= StartBeatN Then
                        If TmpPoint.BeatN > EndBeatN Then Return Found
                        Found = True
                        .Points.RemoveAt(Ev_N)
                        StartN = Ev_N
                        Restart = True
                        Exit For
                    End If
                Next
            Loop While Restart
        End With
        Return Found
    End Function
    ''' <summary>
    ''' Uses the same restart-after-RemoveAt pattern as Brush_RemoveEvents, but keys on selection
    ''' and always scans to the end. Selected fixed points at indices 0 and 1 are kept.
    ''' </summary>
    Public Function RemoveSelectedPoints(ByVal auto As AudioEngine.AutomationClass) As Boolean
        Dim StartN As Integer
        Dim Found As Boolean = False
        StartN = 2
        Dim TmpPoint As AudioEngine.AutomationClass.AutomationPointClass
        Dim Restart As Boolean
        With auto
            Do
                Restart = False
                For Ev_N = StartN To .Points.Count - 1
                    TmpPoint = .Points(Ev_N)
                    If TmpPoint.Selected Then
                        Found = True
                        .Points.RemoveAt(Ev_N)
                        StartN = Ev_N
                        Restart = True
                        Exit For
                    End If
                Next
            Loop While Restart
        End With
        Return Found
    End Function
    ''' <summary>
    ''' Unlike the removal methods, this also checks the fixed points, so a selected start or end
    ''' point counts.
    ''' </summary>
    Public Function AutomationHasSelectedPoints(ByVal auto As AudioEngine.AutomationClass) As Boolean
        For Each Ev In auto.Points
            If Ev.Selected Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Shifts each selected point's value by AddValue, clamped to 0..1, and its beat by AddBeats.
    ''' Returns whether any point from index 1 on was selected.
    ''' </summary>
    Public Function MoveSelectedPoints(ByVal auto As AudioEngine.AutomationClass, ByVal AddBeats As Double, ByVal AddValue As Double) As Boolean
        Dim Ev As AudioEngine.AutomationClass.AutomationPointClass
        Dim Found As Boolean = False

        With auto
            ' Index 0 is skipped, so the start point never changes. Index 1 may change value but
            ' keeps its beat.
            For EvN = 1 To .Points.Count - 1
                Ev = .Points(EvN)
                If Ev.Selected Then
                    Ev.Value = Util.FixBound(Ev.Value + AddValue, 0.0, 1.0)
                    If EvN <> 1 Then Ev.BeatN += AddBeats
                    Found = True
                End If
            Next

            'Sort zone
            Dim LastP = .Points.Count - 1
            ' Points are kept from passing their neighbours. When moving left, a forward pass
            ' lifts any point that fell before its predecessor to predecessor + 0.001: a point at
            ' 5 moved -2 to 3, behind one at 4, ends at 4.001.
            If AddBeats < 0 Then
                For EvN = 1 To LastP
                    Ev = .Points(EvN)
                    If Ev.BeatN < .Points(EvN - 1).BeatN Then
                        Ev.BeatN = .Points(EvN - 1).BeatN + 0.001
                    End If
                Next
            Else
                ' When moving right, a backward pass pulls any point that went past its successor
                ' back to successor - 0.001: a point at 4 moved +2, beyond one at 5, ends at
                ' 4.999.
                For EvN = LastP - 1 To 0 Step -1
                    Ev = .Points(EvN)
                    If Ev.BeatN > .Points(EvN + 1).BeatN Then
                        Ev.BeatN = .Points(EvN + 1).BeatN - 0.001
                    End If
                Next
            End If
        End With

        Return Found
    End Function
    ''' <summary>
    ''' Rebuilds the whole point list for a clip move. Selected points are cloned at the shifted
    ''' beat, and unselected points covered by a zone are dropped. In copy mode the originals also
    ''' stay, as deselected clones. Returns True whenever it reaches the end.
    ''' </summary>
    Public Function MoveSelectedPointsAudioClip(ByVal auto As AudioEngine.AutomationClass, ByVal AddBeats As Double, CopyMode As Boolean, MovePointsZones As List(Of GFAutomationEditor.MovePointZone)) As Boolean
        ' Without zones this becomes a plain beat move with no value change.
        If MovePointsZones Is Nothing OrElse MovePointsZones.Count = 0 Then Return MoveSelectedPoints(auto, AddBeats, 0)
        Dim ShiftTime As Double
        ShiftTime = AddBeats

        If ShiftTime < 0 Then
            Dim ResetTime = MovePointsZones(0).BeatN1
            ' A leftward shift is capped at the first zone's BeatN1: with BeatN1 = 3 and AddBeats
            ' = -5, the shift becomes -3.
            If ShiftTime < -ResetTime Then
                ShiftTime = -ResetTime
            End If
        End If

        Dim NewList As New List(Of AudioEngine.AutomationClass.AutomationPointClass)
        Dim Point_I, PointBeat As Double
        With auto
            For PointN = 2 To .Points.Count - 1
                Dim tmpPoint = .Points(PointN)

                PointBeat = tmpPoint.BeatN
                If tmpPoint.Selected Then
                    Point_I = PointBeat
                    PointBeat += ShiftTime
                    ' The moved copy gets a new ID and keeps its Selected flag.
                    Dim newPoint = tmpPoint.Clone
                    newPoint.ID = Project.IDCounter
                    newPoint.BeatN = PointBeat
                    NewList.Add(newPoint)
                    ' In copy mode the original beat is restored and the point falls through to be
                    ' kept. Otherwise the original is dropped.
                    If CopyMode Then
                        PointBeat = Point_I
                    Else
                        Continue For
                    End If

                Else

                    'Point may be unselected, but be hidden into a selected zone
                    Dim KeepPoint As Boolean = True
                    For Each Zone In MovePointsZones
                        ' Unselected points that the moved material lands on are discarded.
                        If Zone.PointIsInsideZone(PointBeat, ShiftTime) Then
                            KeepPoint = False
                            Exit For
                        End If
                    Next
                    If Not KeepPoint Then
                        Continue For
                    Else
                        If tmpPoint.Selected And Not CopyMode Then
                            Continue For
                        End If
                    End If
                End If


                ' Each kept point is cloned with a new ID, so the rebuilt list shares no objects
                ' with the old one except the two fixed points.
                tmpPoint = tmpPoint.Clone
                tmpPoint.ID = Project.IDCounter

                'Deselect if copy mode
                If CopyMode Then tmpPoint.Selected = False

                NewList.Add(tmpPoint)

            Next

            ' Sorting uses the point type's own comparison. The fixed start and end points are
            ' then put back at indices 0 and 1 unchanged, and the new list replaces the old one.
            NewList.Sort()
            NewList.Insert(0, .Points(0))
            NewList.Insert(1, .Points(1))
            .Points = NewList
        End With
        Return True
    End Function

End Class
