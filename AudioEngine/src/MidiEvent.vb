''' <summary>
''' Holds one MIDI or meta event placed at a beat position, with the channel and data bytes in Data
''' and any fractional value, such as a tempo's BPM, in FloatData. Events sort by beat, with
''' note-offs ahead of note-ons at the same beat. Clone gives each copy its own Data array. Shared
''' factory methods fill Data through the index constants declared in the class.
''' </summary>
Public Class MidiEvent
    Implements IComparable(Of MidiEvent)
    Implements ICloneable

    Public EventType As MidiEvent_Type
    Public BeatN As Double
    ''' <summary>
    ''' Four slots: index 0 is the channel, and 1 and 2 hold the note and velocity, or the
    ''' controller number and value.
    ''' </summary>
    Public Data(3) As Integer
    Public FloatData As Double
    ''' <summary>
    ''' EndBeatN adds this to BeatN.
    ''' </summary>
    Public Length As Double ' in Beats

    Public ID As Integer
    <Xml.Serialization.XmlIgnore()>
    Public Selected As Boolean


    ReadOnly Property MidiChannel As Integer
        Get
            Return Data(Event_ChannelN_Index)
        End Get
    End Property

    Public ReadOnly Property IsNoteEvent As Boolean
        Get
            If EventType = MidiEvent_Type.NoteOff Or EventType = MidiEvent_Type.NoteOn Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ReadOnly Property EndBeatN As Double
        Get
            Return BeatN + Length
        End Get
    End Property

    ReadOnly Property IsNoteOnEvent() As Boolean
        Get
            ' Under the MIDI convention a NoteOn with velocity 0 is a note-off, so only a positive
            ' velocity counts as a note-on.
            Return EventType = MidiEvent_Type.NoteOn And Data(2) > 0
        End Get
    End Property


    ReadOnly Property IsNoteOffEvent() As Boolean
        Get
            ' Matches explicit NoteOff events and NoteOn events with velocity 0, the form
            ' CreateEvent_NoteOff produces.
            Return EventType = MidiEvent_Type.NoteOff OrElse (EventType = MidiEvent_Type.NoteOn And Data(2) = 0)
        End Get
    End Property

    ''' <summary>
    ''' Compares only the Data slots, not EventType, BeatN or FloatData.
    ''' </summary>
    Function IsRawDataEqualTO(ByVal other As MidiEvent) As Boolean
        For i As Integer = 0 To Data.GetUpperBound(0)
            If Data(i) <> other.Data(i) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Orders by BeatN; at equal beats, a note-off sorts before a note-on, so a note that ends on a
    ''' beat is handled before one that starts there; all other ties return 0.
    ''' </summary>
    Function CompareTo(ByVal other As MidiEvent) As Integer Implements IComparable(Of MidiEvent).CompareTo
        If Me.BeatN > other.BeatN Then Return 1
        If Me.BeatN < other.BeatN Then Return -1
        If (Me.IsNoteEvent AndAlso other.IsNoteEvent) Then
            Dim a As Boolean = Me.IsNoteOffEvent
            Dim b As Boolean = other.IsNoteOffEvent
            If a And b Then Return 0

            If a Then Return -1
            If b Then Return 1
        End If

        Return 0
    End Function

#Region "Constructors"
    Sub New()

    End Sub

    Sub New(ByVal ID As Long, ByVal BeatN As Double, ByVal StatusByte As Integer, Optional ByVal DataByte1 As Integer = 0, Optional ByVal DataByte2 As Integer = 0, Optional ByVal DataByte3 As Integer = 0)
        Me.ID = ID
        ' The status byte's high nibble is the event type and its low nibble is the channel; for
        ' example &H93 gives NoteOn on channel 3.
        EventType = StatusByte And &HF0
        Data(0) = StatusByte And &HF

        Data(1) = DataByte1
        Data(2) = DataByte2
        Data(3) = DataByte3
        Me.BeatN = BeatN
    End Sub

    Sub New(ByVal BeatN As Double, ByVal StatusByte As Integer, Optional ByVal DataByte1 As Integer = 0, Optional ByVal DataByte2 As Integer = 0, Optional ByVal DataByte3 As Integer = 0)
        EventType = StatusByte And &HF0
        Data(0) = StatusByte And &HF

        Data(1) = DataByte1
        Data(2) = DataByte2
        Data(3) = DataByte3
        Me.BeatN = BeatN
    End Sub
#End Region

    Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone copies the array reference, so Data is replaced with a fresh copy to
        ' keep the clone's bytes independent.
        Dim MC As MidiEvent = MemberwiseClone()
        MC.Data = New Integer(Data.GetUpperBound(0)) {}
        For i As Integer = 0 To Data.GetUpperBound(0)
            MC.Data(i) = Data(i)
        Next
        Return MC
    End Function


    ''' <summary>
    ''' Data slot that holds the channel number for every event kind.
    ''' </summary>
    Public Const Event_ChannelN_Index = 0

    ''' <summary>
    ''' Controller numbers from the MIDI standard, stored in Data(ControllerEvent_Type).
    ''' </summary>
    Enum Controllers
        Bank_Select = 0
        Modulation_Wheel_COARSE = 1
        Breath_controller_COARSE = 2
        Foot_Pedal_COARSE = 4
        Portamento_Time_COARSE = 5
        Data_Entry_COARSE = 6
        Volume_COARSE = 7
        Balance_COARSE = 8
        Pan_position_COARSE = 10
        Expression_COARSE = 11
        Effect_Control_1_COARSE = 12
        Effect_Control_2_COARSE = 13
        General_Purpose_Slider_1 = 16
        General_Purpose_Slider_2 = 17
        General_Purpose_Slider_3 = 18
        General_Purpose_Slider_4 = 19
        Bank_Select_FINE = 32
        Modulation_Wheel_FINE = 33
        Breath_controller_FINE = 34
        Foot_Pedal_FINE = 36
        Portamento_Time_FINE = 37
        Data_Entry_FINE = 38
        Volume_FINE = 39
        Balance_FINE = 40
        Pan_position_FINE = 42
        Expression_FINE = 43
        Effect_Control_1_FINE = 44
        Effect_Control_2_FINE = 45
        Hold_Pedal_ONOFF = 64
        Portamento_ONOFF = 65
        Sustenuto_Pedal_ONOFF = 66
        Soft_Pedal_ONOFF = 67
        Legato_Pedal_ONOFF = 68
        Hold_2_Pedal_ONOFF = 69
        Sound_Variation = 70
        Sound_Timbre = 71
        Sound_Release_Time = 72
        Sound_Attack_Time = 73
        Sound_Brightness = 74
        Sound_Control_6 = 75
        Sound_Control_7 = 76
        Sound_Control_8 = 77
        Sound_Control_9 = 78
        Sound_Control_10 = 79
        General_Purpose_Button_1_ONOFF = 80
        General_Purpose_Button_2_ONOFF = 81
        General_Purpose_Button_3_ONOFF = 82
        General_Purpose_Button_4_ONOFF = 83
        Effects_Level = 91
        Tremulo_Level = 92
        Chorus_Level = 93
        Celeste_Level = 94
        Phaser_Level = 95
        Data_Button_increment = 96
        Data_Button_decrement = 97
        Non_registered_Parameter_COARSE = 98
        Non_registered_Parameter_FINE = 99
        Registered_Parameter_COARSE = 100
        Registered_Parameter_FINE = 101
        All_Sound_Off = 120
        All_Controllers_Off = 121
        Local_Keyboard_ONOFF = 122
        All_Notes_Off = 123
        Omni_Mode_Off = 124
        Omni_Mode_On = 125
        Mono_Operation = 126
        Poly_Operation = 127
    End Enum

    ''' <summary>
    ''' Data slot indexes for note events; the controller pair below reuses slots 1 and 2.
    ''' </summary>
    Public Const NoteEvent_Note_Index = 1
    Public Const NoteEvent_Velocity_Index = 2

    Public Const ControllerEvent_Type = 1
    Public Const ControllerEvent_Value = 2

    Public Shared Function CreateEvent_NoteOn(ByVal ChannelN As Integer, ByVal NoteN As Integer, ByVal Velocity As Integer, Optional ByVal BeatN As Double = 0) As MidiEvent
        Dim M As New MidiEvent
        M.EventType = MidiEvent_Type.NoteOn
        M.Data(Event_ChannelN_Index) = ChannelN
        M.Data(NoteEvent_Note_Index) = NoteN
        M.Data(NoteEvent_Velocity_Index) = Velocity
        M.BeatN = BeatN
        Return M
    End Function

    ''' <summary>
    ''' Encoded as a NoteOn with velocity 0, which IsNoteOffEvent and CompareTo treat as a note-off.
    ''' </summary>
    Public Shared Function CreateEvent_NoteOff(ByVal ChannelN As Integer, ByVal NoteN As Integer, Optional ByVal BeatN As Double = 0) As MidiEvent
        Dim M As New MidiEvent
        M.EventType = MidiEvent_Type.NoteOn
        M.Data(Event_ChannelN_Index) = ChannelN
        M.Data(NoteEvent_Note_Index) = NoteN
        M.Data(NoteEvent_Velocity_Index) = 0
        M.BeatN = BeatN
        Return M
    End Function

    Public Shared Function CreateEvent_Controller(ByVal ChannelN As Integer, ByVal ControllerType As Controllers, ByVal Value As Integer, Optional ByVal BeatN As Double = 0) As MidiEvent
        Dim M As New MidiEvent
        M.EventType = MidiEvent_Type.Controller
        M.Data(Event_ChannelN_Index) = ChannelN
        M.Data(ControllerEvent_Type) = ControllerType
        M.Data(ControllerEvent_Value) = Value
        M.BeatN = BeatN
        Return M
    End Function

    Public Shared Function CreateEvent_PatchChange(ByVal ChannelN As Integer, ByVal PatchN As Integer, Optional ByVal BeatN As Double = 0) As MidiEvent
        Dim M As New MidiEvent
        M.EventType = MidiEvent_Type.Patch
        M.Data(Event_ChannelN_Index) = ChannelN
        M.Data(1) = PatchN
        M.BeatN = BeatN
        Return M
    End Function

    Public Enum MidiChannel_SpecialEvent
        None
        AllNotesOff
    End Enum

    ''' <summary>
    ''' Channel message types equal the status byte's high nibble; the larger values cannot come
    ''' from a status byte, so they are only ever set directly.
    ''' </summary>
    Public Enum MidiEvent_Type
        NoteOff = &H80
        NoteOn = &H90
        AfterTouch = &HA0
        Controller = &HB0
        Patch = &HC0
        ChannelPressure = &HD0
        PitchWheel = &HE0
        SysEx = &HF0

        ''' <summary>
        ''' Meta event codes in standard MIDI file form, FF followed by the meta type; MidiClock
        ''' reads a Tempo event's BPM from FloatData.
        ''' </summary>
        Tempo = &HFF51
        TimeSignature = &HFF58
        KeySignature = &HFF59
        Marker = &HFF06 'Text event
        LoopJump = &H10000 'internal
    End Enum


End Class
