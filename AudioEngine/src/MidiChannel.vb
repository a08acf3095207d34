' Builds one MIDI channel's event list per block by merging its inputs' RawEvents. It then
' transposes notes, scales velocities, appends automation controller events and moves every
' channel message onto OutputChannel. Pan, volume and patch go out in the first block after Start,
' and pan or volume go out again after their setters flag a change. RequestData_Internal works
' once per SampleNumber, and Init, Start, Stop and Free forward to every input. Changes to the
' automation list are serialized on SyncLockOBJ.
Imports System.Threading
Public Class MidiChannel
    Inherits MidiDataFlow_ParentClass

    Public AutomationObjs As New List(Of AutomationClass)
    Public Inputs As New List(Of MidiDataFlow_ParentClass)
    ''' <summary>
    ''' Default 64, the centre of MIDI's 0–127 pan range.
    ''' </summary>
    Public wPan As Integer = 64
    Public Property Pan() As Integer
        Get
            Return wPan
        End Get
        Set(ByVal value As Integer)

            ' The setter only raises a flag; the Pan controller goes out in the next
            ' RequestData_Internal.
            wPan = value
            updatePan = True
        End Set
    End Property
    Public wVolume As Integer = 100
    Public Property Volume() As Integer
        Get
            Return wVolume
        End Get
        Set(ByVal value As Integer)
            wVolume = value
            updateVolume = True
        End Set
    End Property
    'This group of private var are used to update the channel immediately
    'when the mute or the idle mode are in effect
    Private InitChannelSettings As Boolean
    ''' <summary>
    ''' Added to the note numbers of note events and wrapped into 0–127.
    ''' </summary>
    Public Transpose As Integer = 0
    Public OutputChannel As Integer = 0
    ''' <summary>
    ''' Sent as a program change only when set, and only in the first block after Start.
    ''' </summary>
    Public Patch As System.Nullable(Of Integer)
    Public VelocityFactor As Double = 1
    Public Muted As Boolean
    Public IdleMode As Boolean

    Private wLoopCallMode As Boolean
    Private wFLAG_RequestData_ReturnPreviousBuffer As Boolean
    Private updatePan As Boolean
    Private updateVolume As Boolean

    ''' <summary>
    ''' The setter forwards the value to each input whose runtime type is exactly MidiEventsData;
    ''' the GetType comparison skips derived types.
    ''' </summary>
    Public Property FLAG_RequestData_ReturnPreviousBuffer() As Boolean
        Get
            Return wFLAG_RequestData_ReturnPreviousBuffer
        End Get
        Set(ByVal Value As Boolean)
            'set this property only if the any input
            'of the mixer is a timeline
            Dim curObj As Object
            Dim CurTimeLine As MidiEventsData
            For Each curObj In Me.Inputs
                If curObj.GetType Is GetType(MidiEventsData) Then
                    CurTimeLine = CType(curObj, MidiEventsData)
                    CurTimeLine.FLAG_RequestData_ReturnPreviousBuffer = Value
                End If
            Next

        End Set
    End Property
    Public Property LoopCallMode() As Boolean
        Get
            Return wLoopCallMode
        End Get
        Set(ByVal Value As Boolean)
            wLoopCallMode = Value
            Dim curObj As Object
            Dim CurTimeLine As MidiEventsData
            For Each curObj In Me.Inputs
                If curObj.GetType Is GetType(MidiEventsData) Then
                    CurTimeLine = CType(curObj, MidiEventsData)
                    CurTimeLine.LoopCallMode = Value
                End If
            Next
        End Set
    End Property

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        Dim CurReturnResult As RequestDataResult
        Dim InputResult As RequestDataResult
        Dim CurrentInput As MidiDataFlow_ParentClass
        'if LastRequestedSamples is equal to SampleNumber 
        'the data has already been requested
        If LastRequestedSample = SampleNumber OrElse FLAG_RequestData_ReturnPreviousBuffer Then Return MidiDataFlow_ParentClass.RequestDataResult.Valid
        RawEvents.Clear()
        Select Case DispatchSpecialEvent
            ' A pending special event is emitted once and then reset below.
            Case MidiEvent.MidiChannel_SpecialEvent.AllNotesOff
                'NOTE : don't close the AllNotesOff with a note off
                'or the channel will be unusable
                For i As Integer = 0 To 127
                    ' Status byte = NoteOff + OutputChannel, one message for each of the 128 note
                    ' numbers.
                    RawEvents.Add(New RawMidiEvent(0, MidiEvent.MidiEvent_Type.NoteOff + Me.OutputChannel, i, 0, 0))
                Next
                'we don't know if the last CC reset is successfull, so we should explicily set the cc controller
                RawEvents.Add(New RawMidiEvent(0, MidiEvent.MidiEvent_Type.Controller + Me.OutputChannel, MidiEvent.Controllers.All_Sound_Off, 0, 0))
        End Select
        DispatchSpecialEvent = MidiEvent.MidiChannel_SpecialEvent.None
        If Me.InitChannelSettings Or updatePan Then RawEvents.Add(New RawMidiEvent(0, MidiEvent.MidiEvent_Type.Controller + Me.OutputChannel, MidiEvent.Controllers.Pan_position_COARSE, wPan, 0))
        ' Each update flag is cleared whether or not its message was sent.
        updatePan = False
        If Me.InitChannelSettings Or updateVolume Then RawEvents.Add(New RawMidiEvent(0, MidiEvent.MidiEvent_Type.Controller + Me.OutputChannel, MidiEvent.Controllers.Volume_COARSE, wVolume, 0))
        updateVolume = False
        If Me.InitChannelSettings Then
            If Patch.HasValue Then RawEvents.Add(New RawMidiEvent(0, MidiEvent.MidiEvent_Type.Patch + Me.OutputChannel, Patch.Value, 0, 0))
            Me.InitChannelSettings = False
        End If

        CurReturnResult = MidiDataFlow_ParentClass.RequestDataResult.Valid

        ' A muted channel still emits the setup and note-off messages built above but returns
        ' before taking input events. LastRequestedSample is not updated, so every call rebuilds
        ' the block.
        If Muted Then Return CurReturnResult
        ' Idle mode leaves the inputs unread but still applies transposition and automation.
        If Not IdleMode Then
            For Each CurrentInput In Inputs
                InputResult = CurrentInput.RequestData(SampleNumber, RequestedSamples)
                ' A result of zero or less from an input becomes the return value and its events
                ' are not merged; a later failure overwrites an earlier one.
                If InputResult <= 0 Then
                    'if the input returns a non valid result keep it and don't combine
                    CurReturnResult = InputResult
                Else
                    RawEvents.AddRange(CurrentInput.RawEvents)
                End If
            Next
        End If


        'apply everything but the velocity factor
        'and the transposition
        If Me.Transpose Then
            TransposeData()
        End If
        'adjust the velocity factor which can be changed by an automation obj
        Dim vFactor As Double = Me.VelocityFactor
        Dim CurAutomation As AutomationClass
        ' The first velocity-factor automation wins, read at this block's start sample.
        For Each CurAutomation In Me.AutomationObjs
            If CurAutomation.AutomationType = AutomationClass.AutomationType_ENUM.Midi_VelocityFactor Then
                vFactor = CurAutomation.GetValueAtPosition(SampleNumber)
                Exit For
            End If
        Next
        ' Example: velocity 100 with factor 0.8 becomes 80; the And mask keeps the 7 low bits.
        If vFactor <> 1 Then Me.ChangeVelocityByFactor(vFactor)

        'add any rawevents generated by the automation
        For Each CurAutomation In Me.AutomationObjs
            If CurAutomation.AutomationType = AutomationClass.AutomationType_ENUM.Midi_Controller Then
                ' Each controller automation fills its RawMidiEvents for this block, and those are
                ' appended here.
                CurAutomation.GenerateMidiRawEvents(SampleNumber, RequestedSamples)
                Me.RawEvents.AddRange(CurAutomation.RawMidiEvents)
            End If
        Next
        ' Runs last, so events from inputs and from automation all end up on OutputChannel.
        UpdateEventsChannel()
        RawEvents.Sort()
        Me.LastRequestedSample = SampleNumber

        Return CurReturnResult

    End Function
    Private Sub UpdateEventsChannel()
        Dim rawev As RawMidiEvent
        For Each rawev In Me.RawEvents
            ' Only channel voice statuses 0x80–0xEF are rewritten: with OutputChannel 5, 0x93
            ' becomes 0x95. System messages keep their status.
            If (rawev.RawData(0) >= &H80 And rawev.RawData(0) < &HF0) Then
                rawev.RawData(0) = (rawev.RawData(0) And &HF0) + Me.OutputChannel
            End If
        Next
    End Sub
    Private Sub TransposeData()
        Dim cRawMidiEv As RawMidiEvent
        For Each cRawMidiEv In Me.RawEvents
            If cRawMidiEv.IsNoteEvent Then
                ' Wraps modulo 128: note 60 with Transpose 12 becomes 72, and note 3 with
                ' Transpose -5 becomes 126.
                cRawMidiEv.RawData(1) = (cRawMidiEv.RawData(1) + Transpose) And &H7F
            End If
        Next
    End Sub
    Private Sub ChangeVelocityByFactor(ByVal wFactor As Double)
        Dim cRawMidiEv As RawMidiEvent
        For Each cRawMidiEv In Me.RawEvents
            If cRawMidiEv.IsNoteEvent Then
                cRawMidiEv.RawData(2) = CInt(cRawMidiEv.RawData(2) * wFactor) And &H7F
            End If
        Next
    End Sub


    ''' <summary>
    ''' Stops at the first input that fails and copies that input's ErrorString.
    ''' </summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer) As Boolean
        Dim curobj As MidiDataFlow_ParentClass

        For Each curobj In Inputs
            If curobj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate) = False Then
                Me.ErrorString = curobj.ErrorString
                Return False

            End If
        Next
        Return True
    End Function
    Public Overrides Function Start() As Boolean
        Me.LastRequestedSample = -1
        ' InitChannelSettings makes the next block send pan, volume and patch, so pending pan and
        ' volume flags are dropped.
        Me.InitChannelSettings = True
        Me.updatePan = False
        Me.updateVolume = False
        Dim curObj As MidiDataFlow_ParentClass
        For Each curObj In Me.Inputs
            curObj.Start()
        Next

        Return True
    End Function
    Public Overrides Function [Stop]() As Boolean
        Dim curObj As MidiDataFlow_ParentClass
        For Each curObj In Me.Inputs
            curObj.Stop()
        Next

        Return True
    End Function
    Public Overrides Function Free() As Boolean
        Dim curObj As MidiDataFlow_ParentClass
        For Each curObj In Me.Inputs
            curObj.Free()
        Next

        Return True

    End Function
    Sub New()
        ObjectID = AE.IDCounter
        Me.RawEvents = New List(Of RawMidiEvent)
    End Sub


#Region "Chanel_BlockView_and_Automation"
    ''' <summary>
    ''' Add and Remove take SyncLockOBJ, so list changes never overlap other holders of the lock.
    ''' </summary>
    Public Sub Automation_Add(ByVal AutomationOBJ As AutomationClass)
        SyncLock SyncLockOBJ
            AutomationObjs.Add(AutomationOBJ)
        End SyncLock

    End Sub

    Public Sub Automation_Remove(ByVal AutomationOBJ As AutomationClass)
        SyncLock SyncLockOBJ
            AutomationObjs.Remove(AutomationOBJ)
        End SyncLock

    End Sub
    ''' <summary>
    ''' Must be paired with Automation_UnLockChannel on the same thread; Monitor.Exit throws if the
    ''' calling thread doesn't hold the lock.
    ''' </summary>
    Public Sub Automation_LockChannel()
        Monitor.Enter(SyncLockOBJ)

    End Sub
    Public Sub Automation_UnLockChannel()
        Monitor.Exit(SyncLockOBJ)
    End Sub
#End Region


End Class
