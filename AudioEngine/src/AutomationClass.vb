' Stores an automation lane as beat-positioned points and turns it into per-buffer gain data for
' playback. Editing works on Points, while playback reads PlaybackPoints, a sorted deep-copied
' snapshot that Init and UnLockEventList rebuild, the latter swapping it in under SyncLockObj,
' which GenerateAudioRuntimeValues also holds while reading. The two-ID constructor seeds points
' at beats -1 and 0, so after sorting indices 0 and 1 are taken and the searches start at index 2.
' Beats past the last point fall back to the last point's value.
Imports System.Drawing
Imports System.Xml.Serialization
Imports GUIControls

Public Class AutomationClass
    Implements ICloneable, iEventsCommonFunctions

    ''' <summary>
    ''' Edited points; the index searches assume ascending BeatN from index 2 onward, and only Init
    ''' and UnLockEventList sort this list.
    ''' </summary>
    Public Points As New List(Of AutomationPointClass)
    ''' <summary>
    ''' Playback copy of Points, only ever replaced by a whole new list, so a reader holding
    ''' SyncLockObj sees one complete sorted list.
    ''' </summary>
    Private PlaybackPoints As List(Of AutomationPointClass)

    Public ID As Long
    Public CustomName_String As String

    Public DestinationID As Long
    Public AutomationType As AutomationType_ENUM
    Public OwnerISAudioChannel As Boolean

    Public ParameterIndex As Integer


    Public MidiControllerNumber As Integer
    <XmlIgnore()> Public Color As Color = Color.SkyBlue
    Public HTMLColor As String
    Public Visible As Boolean = True


    Sub New()

    End Sub

    ''' <summary>
    ''' Seeds the two leading points at beats -1 and 0, both at value 0.5, with the caller's IDs;
    ''' the parameterless constructor leaves Points empty.
    ''' </summary>
    Public Sub New(ByVal ID1 As Long, ByVal ID2 As Long)
        If True Then
            Dim wPoint As New AutomationPointClass
            With wPoint
                .BeatN = -1
                .ID = ID1
                .Value = 0.5
            End With

            Dim wPoint2 As New AutomationPointClass
            With wPoint2
                .BeatN = 0
                .ID = ID2
                .Value = 0.5
            End With

            Points.Add(wPoint)
            Points.Add(wPoint2)
        End If
    End Sub

    ''' <summary>
    ''' Linear search by ID; with duplicate IDs the first in list order wins, and Nothing comes back
    ''' when no point matches.
    ''' </summary>
    <XmlIgnore()> Default ReadOnly Property Point(ByVal ID As Long) As AutomationPointClass
        Get
            For Each wPoint In Points
                If wPoint.ID = ID Then Return wPoint
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reads Points: an exact hit returns that point's value, past the end returns the last point's
    ''' value, otherwise it interpolates linearly to the next point. Example: beats -1, 0, 4, 8 with
    ''' values at 4 and 8 of 0.2 and 0.6; BeatPos 5 gives fraction 1/4 and 0.2 + 0.4 × 0.25 = 0.3.
    ''' </summary>
    Public Function GetValueAtPosition(ByVal BeatPos As Double) As Double


        Dim BeatDistance As Double
        Dim BeatOscilation As Double


        Dim I As Integer = GetPointIndexAtPosition(BeatPos)

        If BeatPos = Points(I).BeatN Then Return Points(I).Value

        ' Index 0 means no point lies at or after BeatPos, so the lane holds the last point's
        ' value.
        If I = 0 Then
            Return Points.Item(Points.Count - 1).Value
        Else

            Dim wPoint As AutomationPointClass = Points(I)
            Dim wPointNext As AutomationPointClass = Points(I + 1)

            BeatDistance = wPointNext.BeatN - wPoint.BeatN
            Dim RelativeBeatPos As Double = BeatPos - wPoint.BeatN

            BeatOscilation = RelativeBeatPos / BeatDistance

            Dim ValueDistance As Double = wPointNext.Value - wPoint.Value

            Return wPoint.Value + ValueDistance * BeatOscilation
        End If

    End Function


    ''' <summary>
    ''' Gets a point located next before the point to be parsed
    ''' </summary>
    ''' <param name="BeatN"></param>
    ''' <returns></returns>
    ''' <remarks>returns 1 if it is at Channel Start, because 0 is the designed Point (the last)</remarks>
    Public Function GetPointIndexAtPosition(ByVal BeatN As Double) As Integer


        ' Non-positive beats map to index 1, the beat-0 point.
        If BeatN <= 0 Then Return 1

        ' Gets the first index from 2 whose beat is at or after BeatN, or -1 when there is none;
        ' stepping back one when that point lies beyond BeatN yields the point at or before BeatN.
        ' Example with beats -1, 0, 4, 8: BeatN 6 finds index 3 and returns 2, BeatN 8 returns 3,
        ' BeatN 10 returns 0.
        Dim wPointIndex As Integer = Util_FindEventIndex(BeatN)
        If wPointIndex = -1 Then Return 0
        If Points(wPointIndex).BeatN > BeatN Then Return wPointIndex - 1
        Return wPointIndex


    End Function


    ''' <summary>
    ''' Searches indices 2 to Count-1, starting from the midpoint Count\2; with two or fewer points
    ''' the range is empty and -1 comes back.
    ''' </summary>
    Private Function Util_FindEventIndex(ByVal BeatN As Double) As Integer
        Return pvFindEvent(BeatN, 2, Points.Count \ 2, Points.Count - 1)
    End Function

    ''' <summary>
    ''' While the range spans 100 or more indices, it checks the point just below index2 and
    ''' recurses into the lower half (keeping index2) or the upper half; smaller ranges are scanned
    ''' linearly for the first beat at or above BeatN, giving -1 if none.
    ''' </summary>
    Private Function pvFindEvent(ByVal BeatN As Double, ByVal index1 As Integer, ByVal index2 As Integer, ByVal endI As Integer) As Integer

        Dim B As Integer
        With Points
            If endI - index1 < 100 Then
                For B = index1 To endI
                    If .Item(B).BeatN >= BeatN Then
                        Return B
                    End If
                Next
                Return -1
            End If

            If .Item(index2 - 1).BeatN >= BeatN Then
                Return pvFindEvent(BeatN, index1, ((index2 - index1) \ 2) + index1, index2)
            Else
                Return pvFindEvent(BeatN, index2, ((endI - index2) \ 2) + index2, endI)
            End If
        End With
    End Function


    ''' <summary>
    ''' One node of the lane; Value is normalized, and the playback conversions map 0 to 1 onto dB
    ''' or pan ranges.
    ''' </summary>
    Public Class AutomationPointClass
        Implements IComparable(Of AutomationPointClass), ICloneable

        Public BeatN As Double
        Public Value As Double
        Public ID As Long
        Public Selected As Boolean
        <XmlIgnore()> Public Flag As AutoPointFlagENUM

        ''' <summary>
        ''' Orders by BeatN only, so Sort arranges points in time; equal beats compare as 0, and
        ''' List.Sort does not keep their prior order.
        ''' </summary>
        Public Function CompareTo(ByVal other As AutomationPointClass) As Integer Implements IComparable(Of AutomationPointClass).CompareTo
            If Me.BeatN < other.BeatN Then Return -1
            If Me.BeatN > other.BeatN Then Return 1
            Return 0
        End Function

        Function Clone() As Object Implements System.ICloneable.Clone
            ' Every field is a value type, so the memberwise copy is fully independent of the
            ' source point.
            Return Me.MemberwiseClone
        End Function

        Public Enum AutoPointFlagENUM
            None
            MoveClearZoneStart
            MoveClearZoneEnd
            ''' <summary>
            ''' Aliases share the underlying values, so ZoneStartSel and MoveClearZoneStart are the
            ''' same flag.
            ''' </summary>
            ZoneStartSel = MoveClearZoneStart
            ZoneEndSel = MoveClearZoneEnd
        End Enum
        Public Sub New()

        End Sub
        Public Sub New(ByVal BeatN As Double, ByVal Value As Double, ByVal ID As Long)
            Me.BeatN = BeatN
            Me.Value = Value
            Me.ID = ID
        End Sub
    End Class

    Public Enum AutomationType_ENUM
        Volume
        Trim
        Pan
        SendLevel
        SendPan
        Midi_VelocityFactor
        Separator
        Midi_Controller
        VST
        VST_Program
        EndIndex
        ' Other names the host uses for the same types.
        Send = SendLevel
        Send_SendLevel = SendLevel
        Send_SendPan = SendPan
        Velocity = Midi_VelocityFactor
        VolumeVelocity = Midi_VelocityFactor
        VST_Param = VST
        VSTFx_Param = VST
        ''' <summary>
        ''' First of the plug-in types, which the host titles with CustomName_String.
        ''' </summary>
        Custom_AudioUnit = VST
    End Enum

#Region "RunTime"

    ''' <summary>
    ''' Tempo-map index passed to the clock conversions; Init sets it back to 0.
    ''' </summary>
    Private PrevTempoMapI As Integer
    ''' <summary>
    ''' Serializes the PlaybackPoints swap in UnLockEventList with the reads in
    ''' GenerateAudioRuntimeValues.
    ''' </summary>
    Private SyncLockObj As New Object

    ''' <summary>
    ''' Sorts Points, copies each point into a fresh list that becomes PlaybackPoints and resets the
    ''' tempo index.
    ''' </summary>
    Public Sub Init(ByVal StartSampleN As Long)
        Points.Sort()

        Dim wPlaybackPoint As New List(Of AutomationPointClass)

        For Each CopyPoint In Points
            wPlaybackPoint.Add(CopyPoint.Clone)
        Next

        PlaybackPoints = wPlaybackPoint
        PrevTempoMapI = 0
    End Sub

    Public Sub GenerateMidiRawEvents(ByVal SamplePosition As Long, ByVal BufferSize As Integer)

        ' Only empties the event list; nothing is added here.
        RawMidiEvents.Clear()

    End Sub

    ''' <summary>
    ''' Output of GenerateAudioRuntimeValues: index 0 holds the value at the buffer start and
    ''' indices 1 to BufferSize-1 a per-sample step. For pan types, index BufferSize starts a
    ''' right-channel half laid out the same way. Starts with 11 slots and grows on demand.
    ''' </summary>
    <XmlIgnore()> Public Runtime_AddValues As Double() = New Double(10) {}
    <XmlIgnore()> Public Shared EmptyValueArray As Double() = New Double(44100) {}

    ''' <summary>
    ''' Fills Runtime_AddValues for one buffer from the PlaybackPoints segment containing the
    ''' buffer's start beat; every slot after a start value carries the same step, so the value
    ''' changes linearly across the buffer.
    ''' </summary>
    Public Sub GenerateAudioRuntimeValues(ByVal SamplePosition As Long, ByVal BufferSize As Integer)

        '------
        ' --- Runtime_AddValues is used for:
        '      Gain, TrimValue, Send Gain, Send Pan
        '      N.A. for Midi
        '
        ' --- Pan is first converted in the effective gain that Right and Left speaker must be
        '
        '------

        Dim BeatN1 As Double                    'start beat
        Dim BeatN2 As Double                     'end beat

        Dim ModeN As Integer = FixBufferSize(BufferSize) 'if pan is used the runtimeValues are doubled
        ' ReDim to upper bound ModeN gives ModeN+1 slots, enough for indices 0 to ModeN-1; the
        ' array only grows.
        If ModeN > Runtime_AddValues.Count Then ReDim Runtime_AddValues(ModeN)

        'initialize the path
        For cnt As Integer = 0 To ModeN - 1
            ' Zeroed first, so any slot not written below means no change for that sample.
            Runtime_AddValues(cnt) = 0
        Next

        ' The segment is picked from BeatN1, the buffer's start beat.
        BeatN1 = AE.PlaybackMidiClock.GetBeatN_From_Sample(SamplePosition, PrevTempoMapI)
        BeatN2 = AE.PlaybackMidiClock.GetBeatN_From_Sample(SamplePosition + BufferSize, PrevTempoMapI)

        'point 2
        SyncLock SyncLockObj
        ' 0 means past the last point; Count-1 means exactly on the last point or, with only the
        ' two seed points, any beat at or before 0. Both hold the last point's value flat.
        Dim PointI2 As Integer = playbackGetPointIndexAtPosition(BeatN1)

        ' -- case automation before the beginning 
        If PointI2 = 0 OrElse PointI2 = PlaybackPoints.Count - 1 Then

            ' --------------
            ' First Section AUTOMATION OUTSIDE START/END SECTION

            Select Case AutomationType
                Case AutomationType_ENUM.Volume
                    ' Only index 0 is set, so the zero steps keep the gain constant across the
                    ' buffer.
                    Runtime_AddValues(0) = utilGetVolumeFactor(PlaybackPoints(PlaybackPoints.Count - 1).Value)
                Case AutomationType_ENUM.Pan, AutomationType_ENUM.SendPan

                    ' Maps value 0..1 to pan +1..-1: 0 gives 1, 0.5 gives 0, 1 gives -1.
                    Dim wPan As Double = (1 - PlaybackPoints(PlaybackPoints.Count - 1).Value) * 2 - 1
                    Dim dB_att_1 As Double, dB_att_2 As Double
                    dB_Functions.Get_dBAttenuation_From_Pan(wPan, dB_att_1, dB_att_2)

                    ' Attenuations are negated into dB gains; the left factor goes to index 0, the
                    ' right one to index BufferSize.
                    Runtime_AddValues(0) = dB_Functions.Get_Factor_from_dB(-dB_att_1)
                    Runtime_AddValues(BufferSize) = dB_Functions.Get_Factor_from_dB(-dB_att_2)

                Case AutomationType_ENUM.Trim
                    Runtime_AddValues(0) = utilGetTrimFactor(PlaybackPoints(PlaybackPoints.Count - 1).Value)
                Case Else
                    ' Any other type, SendLevel included, ends in an exception.
                    Throw New Exception("TODO")
            End Select


        Else
            ' -------------
            '  Normal section  ( between Points)

            Dim wPoint As AutomationPointClass = PlaybackPoints(PointI2)
            Dim wPoint2 As AutomationPointClass

            If PointI2 = 1 Then
                wPoint2 = PlaybackPoints(2)
            Else
                wPoint2 = PlaybackPoints(PointI2 + 1)
            End If

            Dim BeatDistance As Double = wPoint2.BeatN - wPoint.BeatN                  ' Distance (in qn) between 2 points
            Dim RelativeBeatPos As Double = BeatN1 - wPoint.BeatN
            ' Example: points at beats 4 and 8 with the buffer starting at beat 5 give 1/4.
            Dim BeatOscilation As Double = RelativeBeatPos / BeatDistance     'Normalized Value Between 0.0 and 1.0

            Dim LeftValue1 As Double
            Dim LeftValue2 As Double
            ' Converts both ends to the domain interpolated below: gain factors for volume and
            ' trim, pan position -1..1 for pan types.
            Select Case AutomationType
                Case AutomationType_ENUM.Volume
                    LeftValue1 = utilGetVolumeFactor(wPoint.Value)
                    LeftValue2 = utilGetVolumeFactor(wPoint2.Value)
                Case AutomationType_ENUM.Trim
                    LeftValue1 = utilGetTrimFactor(wPoint.Value)
                    LeftValue2 = utilGetTrimFactor(wPoint2.Value)
                Case AutomationType_ENUM.Pan, AutomationType_ENUM.SendPan
                    LeftValue1 = (1 - wPoint.Value) * 2 - 1
                    LeftValue2 = (1 - wPoint2.Value) * 2 - 1
                Case Else
                    Throw New Exception("TODO")
            End Select

            Dim LeftDistance As Double = LeftValue2 - LeftValue1          'total distance (as value) between 2 values
            ' Value at the buffer's start beat; for pan this is a pan position, overwritten in the
            ' pan branch.
            Dim LeftRel As Double = LeftValue1 + LeftDistance * BeatOscilation

            Runtime_AddValues(0) = LeftRel     'first value

            'Interpolation
            Dim SampleN1 As Long = AE.PlaybackMidiClock.GetSample_From_BeatN(wPoint.BeatN, (PrevTempoMapI))
            ' The parentheses around PrevTempoMapI pass a copy, so these calls cannot change the
            ' field even if the parameter is ByRef.
            Dim SampleN2 As Long = AE.PlaybackMidiClock.GetSample_From_BeatN(wPoint2.BeatN, (PrevTempoMapI))


            If Not (AutomationType = AutomationType_ENUM.Pan) And Not (AutomationType = AutomationType_ENUM.SendPan) Then

                'Standard Interpolation
                Dim LeftStep As Double = LeftDistance / (SampleN2 - SampleN1)
                ' Step is the segment's whole change divided by its sample length; example: a
                ' factor from 1.0 to 0.5 over 48000 samples steps about -0.0000104 per sample.
                For ctr = 1 To BufferSize - 1
                    Runtime_AddValues(ctr) = LeftStep
                Next

            Else
                'Pan Mode

                '(must go in dB for smoothing.. The increase in Db is linear, not in factor 
                ' otherwise "if Leftvalue1<>1 then rightValue1 <>1" breaks a cycle!)


                'starting attenuation
                Dim dB_att1_Left As Double, dB_att1_Right As Double
                ' Each end's pan becomes left/right attenuation, then gain factors; the steps are
                ' linear in those factors.
                dB_Functions.Get_dBAttenuation_From_Pan(LeftValue1, dB_att1_Left, dB_att1_Right)

                'ending attenuation
                Dim dB_att2_Left As Double, dB_att2_Right As Double
                dB_Functions.Get_dBAttenuation_From_Pan(LeftValue2, dB_att2_Left, dB_att2_Right)

                'factors
                Dim Left1 As Double = dB_Functions.Get_Factor_from_dB(-dB_att1_Left)
                Dim Right1 As Double = dB_Functions.Get_Factor_from_dB(-dB_att1_Right)

                Dim Left2 As Double = dB_Functions.Get_Factor_from_dB(-dB_att2_Left)
                Dim Right2 As Double = dB_Functions.Get_Factor_from_dB(-dB_att2_Right)

                'steps
                Dim LeftStep As Double = (Left2 - Left1) / (SampleN2 - SampleN1) 'total distance / total timeDistance
                Dim RightStep As Double = (Right2 - Right1) / (SampleN2 - SampleN1)

                'first value
                'this value is used by pan to correct values according faders, 
                'so even the first value must pass from dB in normal attenuation
                Runtime_AddValues(0) = Left1 + (Left2 - Left1) * BeatOscilation
                ' Both start values are interpolated between the end factors by BeatOscilation;
                ' the left one replaces the pan position put in index 0 earlier.
                Runtime_AddValues(BufferSize) = Right1 + (Right2 - Right1) * BeatOscilation

                For cnt = 1 To BufferSize - 1
                    ' Left steps fill 1 to BufferSize-1 and right steps BufferSize+1 to
                    ' 2×BufferSize-1, the layout FixBufferSize sized for.
                    Runtime_AddValues(cnt) = LeftStep
                    Runtime_AddValues(cnt + BufferSize) = RightStep
                Next

            End If
        End If
        End SyncLock

    End Sub

    Private Shared Function utilGetVolumeFactor(ByVal AutomationValue As Double) As Double
        ' dB is 40·log10(value) + 6, rounded to 0.1: 1 gives +6 (MaxVolume), 0.5 gives -6.0, 0.1
        ' gives -34, and 0 gives negative infinity from Log10.
        Dim dB As Double = Math.Round(Math.Log10(AutomationValue) * 40 + 6, 1)
        Return dB_Functions.Get_Factor_from_dB(dB)
    End Function

    Private Shared Function utilGetTrimFactor(ByVal AutomationValue As Double) As Double
        ' Linear map of 0..1 onto -20..+20 dB, the MinTrimLevel/MaxTrimLevel span: 0.5 gives 0 dB,
        ' 0.75 gives +10.
        Dim dB As Double = Math.Round(AutomationValue * 40 - 20, 1)
        Return dB_Functions.Get_Factor_from_dB(dB)
    End Function


    ''' <summary>
    ''' Pan types need a left and a right half, hence twice the buffer size.
    ''' </summary>
    Private Function FixBufferSize(ByVal wBufferSize As Integer) As Integer
        Select Case AutomationType
            Case AutomationType_ENUM.Pan,
                 AutomationType_ENUM.SendPan : Return wBufferSize * 2
            Case Else
                Return wBufferSize
        End Select
    End Function



    <XmlIgnore()> Public RawMidiEvents As New List(Of RawMidiEvent)

#End Region


    ''' <summary>
    ''' MemberwiseClone copies references, so Points is replaced by a list of cloned points;
    ''' PlaybackPoints, Runtime_AddValues, RawMidiEvents and SyncLockObj stay shared with the
    ''' source.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim wAuto As AutomationClass = Me.MemberwiseClone()

        wAuto.Points = New List(Of AutomationClass.AutomationPointClass)

        For Each wPoint In Me.Points
            wAuto.Points.Add(wPoint.Clone)
        Next

        Return wAuto
    End Function

    Public Function GetEvent(ByVal ID As Long) As Object Implements iEventsCommonFunctions.GetEvent
        ' Nothing when no point has that ID.
        Return Me.Point(ID)
    End Function

    ''' <summary>
    ''' IDs of selected points, in current list order.
    ''' </summary>
    Public Function GetSelectedEventsIDs() As List(Of Long) Implements iEventsCommonFunctions.GetSelectedEventsIDs
        Dim L As New List(Of Long)
        For Each wPoint In Points
            If wPoint.Selected Then L.Add(wPoint.ID)
        Next

        Return L
    End Function

    ''' <summary>
    ''' Does nothing; edits to Points stay out of playback until UnLockEventList publishes them.
    ''' </summary>
    Public Sub LockEventList() Implements iEventsCommonFunctions.LockEventList

    End Sub

    <XmlIgnore()> Public ReadOnly Property MaxEventLength As Double Implements iEventsCommonFunctions.MaxEventLength
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Sorts the edited points, copies them outside the lock and swaps the new list in under
    ''' SyncLockObj, so the lock covers only a reference assignment.
    ''' </summary>
    Public Sub UnLockEventList() Implements iEventsCommonFunctions.UnLockEventList
        Points.Sort()

        Dim wNewList As New List(Of AutomationPointClass)
        For Each P In Points
            wNewList.Add(P.Clone)
        Next

        SyncLock SyncLockObj
            PlaybackPoints = wNewList
        End SyncLock

    End Sub

    ''' <summary>
    ''' Gets a point located next before the point to be parsed
    ''' </summary>
    ''' <param name="BeatN"></param>
    ''' <returns></returns>
    ''' <remarks>returns 1 if it is at Channel Start, because 0 is the designed Point (the last)</remarks>
    Public Function playbackGetPointIndexAtPosition(ByVal BeatN As Double) As Integer


        ' Same rules and return values as GetPointIndexAtPosition, applied to PlaybackPoints.
        If BeatN <= 0 Then Return 1

        Dim wPointIndex As Integer = playbackUtil_FindEventIndex(BeatN)
        If wPointIndex = -1 Then Return 0
        If PlaybackPoints(wPointIndex).BeatN > BeatN Then Return wPointIndex - 1
        Return wPointIndex


    End Function

    Private Function playbackUtil_FindEventIndex(ByVal BeatN As Double) As Integer
        Return playbackpvFindEvent(BeatN, 2, PlaybackPoints.Count \ 2, PlaybackPoints.Count - 1)
    End Function

    ''' <summary>
    ''' Same halving and linear scan as pvFindEvent, over PlaybackPoints.
    ''' </summary>
    Private Function playbackpvFindEvent(ByVal BeatN As Double, ByVal index1 As Integer, ByVal index2 As Integer, ByVal endI As Integer) As Integer

        Dim B As Integer
        With PlaybackPoints
            If endI - index1 < 100 Then
                For B = index1 To endI
                    If .Item(B).BeatN >= BeatN Then
                        Return B
                    End If
                Next
                Return -1
            End If

            If .Item(index2 - 1).BeatN >= BeatN Then
                Return playbackpvFindEvent(BeatN, index1, ((index2 - index1) \ 2) + index1, index2)
            Else
                Return playbackpvFindEvent(BeatN, index2, ((endI - index2) \ 2) + index2, endI)
            End If
        End With
    End Function

    Public Sub ClearSelection() Implements iEventsCommonFunctions.ClearSelection
        For Each wPoint In Points
            wPoint.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Beat of the last list entry, which is the lane's end only while Points is sorted and
    ''' non-empty.
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property ChannelLength As Double Implements iEventsCommonFunctions.ChannelLength
        Get
            Return Points(Points.Count - 1).BeatN
        End Get
    End Property
End Class
