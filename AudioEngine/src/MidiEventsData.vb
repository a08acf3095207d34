''' <summary>
''' The MIDI counterpart of AudioEventsData: the events of one MIDI track, handed to a MidiChannel
''' as RawEvents for each requested block. Edits go to MidiEvents; playback reads a sorted copy that
''' Init and UnLockEventList take.
''' </summary>
Public Class MidiEventsData
    Inherits MidiDataFlow_ParentClass
    Implements iEventsCommonFunctions

    Public MidiEvents As List(Of MidiEvent)
    Public MidiClock As MidiClock
    Public Debug_IDString As String
    Public FLAG_RequestData_ReturnPreviousBuffer As Boolean

    Private PlaybackEvents As New List(Of MidiEvent)
    Private EventListLocked As Boolean
    Private wLoopCallMode As Boolean
    Private LoopCallCounter As Integer
    Private LoopCallRequestedSamples As Integer

    ''' <summary>
    ''' In loop-call mode a block arrives in two calls, up to the loop end and then from the loop
    ''' start. The second call keeps the first call's events and adds its own after them.
    ''' </summary>
    Public Property LoopCallMode() As Boolean
        Get
            Return wLoopCallMode
        End Get
        Set(ByVal value As Boolean)
            wLoopCallMode = value
            LoopCallCounter = 0
        End Set
    End Property

#Region "Constructors"
    Sub New()
        ObjectID = AE.IDCounter
        Me.RawEvents = New List(Of RawMidiEvent)
        Me.MidiEvents = New List(Of MidiEvent)
    End Sub

    ''' <summary>
    ''' Takes the events of one channel of a MidiFileImport. Each note on gets the Length up to its
    ''' note off (a note on with velocity 0 counts as one), and the note off is dropped, so notes
    ''' are edited as note ons with a length. A note on with no note off keeps Length 0.
    ''' </summary>
    Sub New(ByVal Events As List(Of MidiEvent))
        Me.New()
        Dim OpenNotes As New List(Of MidiEvent)
        For Each E As MidiEvent In Events
            If E.IsNoteOffEvent Then
                For i As Integer = 0 To OpenNotes.Count - 1
                    If OpenNotes(i).Data(MidiEvent.NoteEvent_Note_Index) = E.Data(MidiEvent.NoteEvent_Note_Index) AndAlso OpenNotes(i).MidiChannel = E.MidiChannel Then
                        OpenNotes(i).Length = E.BeatN - OpenNotes(i).BeatN
                        OpenNotes.RemoveAt(i)
                        Exit For
                    End If
                Next
            Else
                If E.IsNoteOnEvent Then OpenNotes.Add(E)
                MidiEvents.Add(E)
            End If
        Next
        MidiEvents.Sort()
    End Sub
#End Region

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer) As Boolean
        If Me.MidiClock Is Nothing Then Throw New Exception("MidiEventsData::Init - MidiClock not set")
        SyncLock SyncLockOBJ
            CopyEventListToPlaybackList()
        End SyncLock
        Me.LastRequestedSample = -1
        Return True
    End Function

    Public Overrides Function Start() As Boolean
        Me.LastRequestedSample = -1
        Return True
    End Function

    Private Sub CopyEventListToPlaybackList()
        PlaybackEvents = New List(Of MidiEvent)(MidiEvents)
        PlaybackEvents.Sort()
    End Sub

    ''' <summary>
    ''' Every channel event whose sample lies in the block becomes a RawMidiEvent at its offset in
    ''' the block; a note on with a Length also gives its note off at the end beat. Meta events
    ''' (tempo, signatures, markers) are not sent.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        If FLAG_RequestData_ReturnPreviousBuffer Then Return RequestDataResult.Valid
        If SampleNumber = Me.LastRequestedSample AndAlso Not wLoopCallMode Then Return RequestDataResult.Valid

        Dim Offset As Long = 0
        If wLoopCallMode AndAlso LoopCallCounter = 1 Then
            Offset = LoopCallRequestedSamples
        Else
            RawEvents.Clear()
        End If
        If wLoopCallMode AndAlso LoopCallCounter = 0 Then LoopCallRequestedSamples = RequestedSamples
        If wLoopCallMode Then LoopCallCounter += 1

        Dim EndSampleN As Long = SampleNumber + RequestedSamples
        Dim TempoMapI As Integer = 0
        For Each E As MidiEvent In PlaybackEvents
            If E.EventType >= MidiEvent.MidiEvent_Type.SysEx Then Continue For
            Dim StatusByte As Integer = E.EventType + E.MidiChannel
            Dim EvSampleN As Long = MidiClock.GetSample_From_BeatN(E.BeatN, TempoMapI)
            If EvSampleN >= EndSampleN Then Exit For
            If EvSampleN >= SampleNumber Then
                AddRawEvent(EvSampleN - SampleNumber + Offset, EvSampleN, StatusByte, E.Data(1), E.Data(2))
            End If
            If E.IsNoteOnEvent AndAlso E.Length > 0 Then
                Dim OffSampleN As Long = MidiClock.GetSample_From_BeatN(E.EndBeatN)
                If OffSampleN >= SampleNumber AndAlso OffSampleN < EndSampleN Then
                    AddRawEvent(OffSampleN - SampleNumber + Offset, OffSampleN, MidiEvent.MidiEvent_Type.NoteOff + E.MidiChannel, E.Data(1), 0)
                End If
            End If
        Next
        RawEvents.Sort()
        Me.LastRequestedSample = SampleNumber
        Return RequestDataResult.Valid
    End Function

    Private Sub AddRawEvent(ByVal RelativeSamplePos As Long, ByVal AbsoluteSamplePos As Long, ByVal StatusByte As Integer, ByVal DataByte1 As Integer, ByVal DataByte2 As Integer)
        Dim R As New RawMidiEvent(RelativeSamplePos, StatusByte, DataByte1, DataByte2)
        R.AbsoluteSamplePos = AbsoluteSamplePos
        RawEvents.Add(R)
    End Sub

#Region "Events list"
    Public Sub AddEvent(ByVal wEvent As MidiEvent)
        MidiEvents.Add(wEvent)
    End Sub

    Public Sub RemoveEvent(ByVal EventID As Long)
        For N As Integer = 0 To MidiEvents.Count - 1
            If MidiEvents(N).ID = EventID Then
                MidiEvents.RemoveAt(N)
                Exit For
            End If
        Next
    End Sub

    Public Function GetEvent(ByVal ID As Long) As Object Implements iEventsCommonFunctions.GetEvent
        For Each N In Me.MidiEvents
            If N.ID = ID Then Return N
        Next
        Return Nothing
    End Function

    Public Sub LockEventList() Implements iEventsCommonFunctions.LockEventList
        Me.EventListLocked = True
    End Sub

    ''' <summary>
    ''' Playback takes the edited list from here on.
    ''' </summary>
    Public Sub UnLockEventList() Implements iEventsCommonFunctions.UnLockEventList
        If EventListLocked Then
            MidiEvents.Sort()
            SyncLock Me.SyncLockOBJ
                CopyEventListToPlaybackList()
            End SyncLock
            Me.EventListLocked = False
        End If
    End Sub

    Public Function GetSelectedEventsIDs() As List(Of Long) Implements iEventsCommonFunctions.GetSelectedEventsIDs
        Dim R As New List(Of Long)
        For Each N In MidiEvents
            If N.Selected Then R.Add(N.ID)
        Next
        Return R
    End Function

    Public Sub ClearSelection() Implements iEventsCommonFunctions.ClearSelection
        For Each N In MidiEvents
            N.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' The beat where the last event ends.
    ''' </summary>
    Public ReadOnly Property ChannelLength() As Double Implements iEventsCommonFunctions.ChannelLength
        Get
            Dim R As Double = 0
            For Each N In MidiEvents
                If N.EndBeatN > R Then R = N.EndBeatN
            Next
            Return R
        End Get
    End Property

    ''' <summary>
    ''' The longest event, in beats.
    ''' </summary>
    Public ReadOnly Property MaxEventLength() As Double Implements iEventsCommonFunctions.MaxEventLength
        Get
            Dim R As Double = 0
            For Each N In MidiEvents
                If N.Length > R Then R = N.Length
            Next
            Return R
        End Get
    End Property
#End Region

End Class
