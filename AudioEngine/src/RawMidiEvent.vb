''' <summary>
''' Holds one MIDI message as up to four raw bytes positioned by sample offset, and sorts so that at
''' equal positions note-off messages come before note-ons.
''' </summary>
Public Class RawMidiEvent
    Implements IComparable(Of RawMidiEvent)
    Implements ICloneable

    ''' <summary>
    ''' Element 0 is the status byte; the rest are data bytes.
    ''' </summary>
    Public RawData() As Integer
    Public RelativeSamplePos As Long
    Public AbsoluteSamplePos As Long

    Public ReadOnly Property IsNoteEvent() As Boolean
        Get
            If (RawData(0) And &HF0) = &H90 Then Return True
            If (RawData(0) And &HF0) = &H80 Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property IsNoteOffEvent() As Boolean
        Get
            If (RawData(0) And &HF0) = &H80 Then Return True
            ' A note-on with velocity 0 counts as note-off.
            If (RawData(0) And &HF0) = &H90 And RawData(2) = 0 Then Return True
            Return False
        End Get
    End Property

    'Ensure that noteoff events will be played first than the noteon events to avoid
    'note cutoff when the same note takes place on the same beat
    Public Function CompareTo(ByVal other As RawMidiEvent) As Integer Implements IComparable(Of RawMidiEvent).CompareTo
        ' Earlier RelativeSamplePos sorts first. At equal positions a note-off sorts before a
        ' note-on, e.g. 80 3C 00 before 90 3C 64. Ties between two note-offs, or involving a
        ' non-note event, return 0.
        Dim result As Integer = Me.RelativeSamplePos - other.RelativeSamplePos
        If result = 0 Then
            If Me.IsNoteEvent = True AndAlso other.IsNoteEvent = True Then
                Dim meIsNoteOff As Boolean = Me.IsNoteOffEvent
                Dim otherIsNoteOff As Boolean = other.IsNoteOffEvent

                If meIsNoteOff = True And otherIsNoteOff = True Then Return 0
                If meIsNoteOff = True Then Return -1
                If otherIsNoteOff = True Then Return 1
            End If
            Return 0
        End If
        Return result
    End Function
    Public Overrides Function ToString() As String
        Dim str As String = ""
        ' Status in hex, then the first data byte in decimal, e.g. "90 60".
        str = Hex(RawData(0)) & " " & RawData(1)
        Return str
    End Function

    Public ReadOnly Property EventType() As MidiEvent.MidiEvent_Type
        Get
            Return RawData(0) And &HF0
        End Get
    End Property

    Public ReadOnly Property ChannelNumber() As Integer
        Get
            ' Channel 0 to 15 from the low nibble.
            Return RawData(0) And &HF
        End Get
    End Property

    Public Sub New()
        ' Four slots are always allocated, even for messages with fewer bytes.
        ReDim RawData(3)
    End Sub

    Public Sub New(ByVal RelativeSamplePos As Long, ByVal DataByte1 As Integer, ByVal DataByte2 As Integer, ByVal DataByte3 As Integer, Optional ByVal DataByte4 As Integer = 0)
        ReDim RawData(3)

        RawData(0) = DataByte1
        RawData(1) = DataByte2
        RawData(2) = DataByte3
        RawData(3) = DataByte4
        Me.RelativeSamplePos = RelativeSamplePos
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Shallow copy: the clone shares the same RawData array, so changing its bytes changes the
        ' original too.
        Return Me.MemberwiseClone
    End Function
End Class
