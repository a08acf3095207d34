Imports System.IO

Public Class MidiFileImport

    ''' <summary>
    ''' Upper-nibble values of channel-message status bytes; the low nibble carries the channel and
    ''' is masked off before matching.
    ''' </summary>
    Private Enum StatusByte As Integer
        NoteOff = &H80
        NoteOn = &H90
        AfterTouch = &HA0
        Controller = &HB0
        Patch = &HC0
        ChannelPressure = &HD0
        PitchWheel = &HE0
        SYSEX = &HF0
        EndOfSYSEX = &HF7
    End Enum

    ''' <summary>
    ''' Meta event codes as 0xFF followed by the type byte, matching the value built in
    ''' ProcessMetaEvent by adding &amp;HFF00 to the type byte.
    ''' </summary>
    Private Enum MidiFile_Events As Integer
        SequenceNumber = &HFF00
        Text = &HFF01
        Copyright = &HFF02
        TrackName = &HFF03
        Instrument = &HFF04
        Lyric = &HFF05
        Marker = &HFF06
        CuePoint = &HFF07
        MIDIPort = &HFF21
        EndOfTrack = &HFF2F
        Tempo = &HFF51
        SMPTEOffset = &HFF54
        TimeSignature = &HFF58
        KeySignature = &HFF59
        ProprietaryEvent = &HFF7F
    End Enum

    Public Delegate Function GetEventIDdelegate() As Long
    ''' <summary>
    ''' Supplies IDs for new events and falls back to GetID, which returns 0, when unset;
    ''' LoadChannels later renumbers channel events, so only tempo, time and key signature events
    ''' keep these IDs.
    ''' </summary>
    Public GetEventID As GetEventIDdelegate

    Public ErrorString As String

    Private Tracks As UInt16
    Private PPQN As UInt16
    Private Events As New List(Of MidiEvent)
    ''' <summary>
    ''' Running status: the last explicit status byte, reused when an event starts with a data byte;
    ''' 0 means none has been seen in this track yet.
    ''' </summary>
    Private PrevStatusByte As Integer
    ''' <summary>
    ''' Beat position of the previous event in the current track, because delta times are relative
    ''' to the event before.
    ''' </summary>
    Private PrevBeatN As Double

    ''' <summary>
    ''' Sixteen lists, one per MIDI channel, rebuilt by LoadChannels on each import.
    ''' </summary>
    Public Channels(15) As List(Of MidiEvent)
    Public Markers As New List(Of Marker)
    Public Class Marker
        Public Text As String
        Public BeatN As Double
    End Class

    Public Tempo As New List(Of MidiEvent)
    Public TimeSignature As New List(Of MidiEvent)
    Public KeySignature As New List(Of MidiEvent)
    Public Text As String
    Public Copyright As String

    Private Function GetID() As Long
        Return 0
    End Function

    ''' <summary>
    ''' Returns False only for an unreadable file or a bad header. Damaged track data sets
    ''' ErrorString but keeps the events parsed so far and still returns True.
    ''' </summary>
    Public Function ImportFile(ByVal FilePath As String) As Boolean
        If GetEventID Is Nothing Then GetEventID = AddressOf GetID

        Events.Clear()
        Markers.Clear()
        Tempo.Clear()
        TimeSignature.Clear()
        KeySignature.Clear()
        Text = Nothing
        Copyright = Nothing

        Dim Bytepos As Integer

        Dim Data() As Byte
        Dim Header As String

        Try
            Data = My.Computer.FileSystem.ReadAllBytes(FilePath)
        Catch ex As Exception
            ErrorString = "File open: " & ex.Message
            Return False
        End Try

        ' 14 bytes is the minimum for "MThd", the 4-byte size and its 6 data bytes.
        If Data Is Nothing OrElse Data.Length < 14 Then
            ErrorString = "Invalid format"
            Return False
        End If

        With Data

            'Check the header
            Header = ByteArrayToString(Data, Bytepos, 4)
            If Header <> "MThd" Then
                ErrorString = "Invalid format"
                Return False
            End If

            'Check Chunk Size (to validate file type)
            Dim ChunkSize As UInt32 = ByteArrayToInt32(Data, Bytepos)
            If ChunkSize <> 6 Then
                ErrorString = "Invalid MThd chunk size"
                Return False
            End If

            'Read Midi format. Only format 1 will be accepted
            Dim MidiFormat As UInt16 = ByteArrayToInt16(Data, Bytepos)
            ' Formats 0 and 1 pass; 2 and above are rejected.
            If MidiFormat > 1 Then
                ErrorString = "Midi data format not supported." & vbNewLine & "Format: " & MidiFormat
                Return False
            End If

            'Get Number of tracks and PPQN from the header
            Tracks = ByteArrayToInt16(Data, Bytepos)
            PPQN = ByteArrayToInt16(Data, Bytepos)

            ' Accepts 1 to 1999; a zero PPQN would make every beat position in ProcessMessage
            ' infinite or NaN.
            If Not (PPQN > 0 And PPQN < 2000) Then
                ErrorString = "PPQN not supported: " & PPQN
                Return False
            End If

            Dim TrackData As String
            Dim CurTrack As Integer

            'Now traverse all the file and get info from all the tracks.
            Bytepos = 14
            ' Eight bytes are needed for a chunk ID and its size before anything is read.
            While Bytepos + 8 <= .Length

                'Search the next chunk
                TrackData = ByteArrayToString(Data, Bytepos, 4)
                If TrackData <> "MTrk" Then
                    'Skip the chunk data
                    Dim SkipSize As UInt32 = ByteArrayToInt32(Data, Bytepos)
                    ' A declared size running past the end of the file stops the walk instead of
                    ' jumping beyond the data.
                    If SkipSize > .Length - Bytepos Then Exit While
                    Bytepos += SkipSize
                Else
                    'Process the track
                    PrevStatusByte = 0
                    PrevBeatN = 0
                    Dim TrackChunkSize As UInt32 = ByteArrayToInt32(Data, Bytepos)
                    ' Clamped to the file length, so a track claiming more bytes than remain stops
                    ' at the end of the data.
                    Dim NextTrackPos As Long = System.Math.Min(TrackChunkSize + CLng(Bytepos), CLng(.Length))
                    Try
                        ' ProcessMessage returns True at End Of Track or when no running status is
                        ' available, which ends this track early.
                        While Bytepos < NextTrackPos
                            If ProcessMessage(Data, Bytepos) Then Exit While
                        End While
                    Catch ex As IndexOutOfRangeException
                        ErrorString = "Invalid data found inside Midi file. Some events will be lost."
                    End Try

                    ' Moves to the declared chunk end whatever point parsing stopped at, so the
                    ' next chunk is found even after an early End Of Track.
                    Bytepos = NextTrackPos
                    CurTrack += 1
                End If
            End While

        End With

        ' Must follow the track loop, since events from all tracks are merged into the channel
        ' lists.
        LoadChannels()
        SetDefaults()

        Return True

    End Function

    ''' <summary>
    ''' With no tempo meta event, adds 120 BPM at beat 0 so Tempo always holds at least one entry
    ''' after an import.
    ''' </summary>
    Private Sub SetDefaults()
        'Some defaults
        If Tempo.Count = 0 Then
            Dim NewE As New MidiEvent
            NewE.BeatN = 0
            NewE.EventType = MidiEvent.MidiEvent_Type.Tempo
            NewE.FloatData = 120
            Tempo.Add(NewE)
        End If
    End Sub

    ''' <summary>
    ''' Distributes Events by their MidiChannel and gives each event a sequential ID in parse order.
    ''' Because tracks are parsed one after another, each channel list is then sorted using
    ''' MidiEvent's own ordering.
    ''' </summary>
    Private Sub LoadChannels()

        'Reorganize all the information by midi channel
        For i As Integer = 0 To 15
            Channels(i) = New List(Of MidiEvent)
        Next

        Dim CurID As Long
        For Each E As MidiEvent In Events
            Channels(E.MidiChannel).Add(E)
            E.ID = CurID
            CurID += 1
        Next

        For i As Integer = 0 To 15
            Channels(i).Sort()
        Next
    End Sub

    ''' <summary>
    ''' Reads one delta time and one event, advancing CurBytepos past both.
    ''' </summary>
    Private Function ProcessMessage(ByRef Data() As Byte, ByRef CurBytepos As Integer) As Boolean

        'True does not exactly means that an error has been found.
        'It rather means that we reached the end of the data to process

        Dim DeltaTicks As Integer = Get_VariableLength_Value(Data, CurBytepos)
        ' Floating division turns ticks into beats, e.g. with PPQN 480 a delta of 240 adds 0.5
        ' beat to PrevBeatN.
        Dim EventBeatN As Double = PrevBeatN + (DeltaTicks / PPQN)

        PrevBeatN = EventBeatN

        ' 0xFF marks a meta event; its type byte follows.
        If Data(CurBytepos) = &HFF Then
            CurBytepos += 1
            Return ProcessMetaEvent(Data, CurBytepos, EventBeatN)
        Else

            'Get StatusByte or reuse the previous if it's not given
            If Data(CurBytepos) And &H80 Then
                PrevStatusByte = Data(CurBytepos)
                CurBytepos += 1
                Return ProcessEvent(Data, CurBytepos, EventBeatN, PrevStatusByte)
            Else
                Return ProcessEvent(Data, CurBytepos, EventBeatN, PrevStatusByte)
            End If
        End If
    End Function

    Private Function ProcessEvent(ByRef data() As Byte, ByRef CurBytepos As Integer, ByVal BeatN As Double, ByVal StatusByte As Integer) As Boolean

        ' A data byte with no prior status in this track cannot be decoded, so the track ends
        ' here.
        If StatusByte = 0 Then
            ErrorString = "Invalid data found inside Midi file. Some events will be lost."
            Return True
        End If

        ' Only the upper nibble chooses the case; the full status byte, including its channel, is
        ' stored in the event.
        Dim StatType As MidiFileImport.StatusByte = StatusByte And &HF0
        Dim SysExLength As Integer

        Select Case StatType
            Case _
            MidiFileImport.StatusByte.NoteOn, _
            MidiFileImport.StatusByte.NoteOff, _
            MidiFileImport.StatusByte.AfterTouch, _
            MidiFileImport.StatusByte.Controller, _
            MidiFileImport.StatusByte.PitchWheel
                ' These messages carry two data bytes.
                Events.Add(New MidiEvent(GetEventID(), BeatN, StatusByte, data(CurBytepos), data(CurBytepos + 1)))
                CurBytepos += 2

            Case MidiFileImport.StatusByte.Patch, _
            MidiFileImport.StatusByte.ChannelPressure
                ' Program change and channel pressure carry one data byte; the second is stored as
                ' 0.
                Events.Add(New MidiEvent(GetEventID(), BeatN, StatusByte, data(CurBytepos), 0))
                CurBytepos += 1

            Case MidiFileImport.StatusByte.SYSEX
                'Read SYSEX length in bytes and skip
                SysExLength = Get_VariableLength_Value(data, CurBytepos)
                ' Skip is clamped to the end of the array.
                CurBytepos += System.Math.Min(SysExLength, data.Length - CurBytepos)
        End Select

        ' Status types not listed above add nothing and leave CurBytepos unchanged.
        Return False
    End Function

    Private Function ProcessMetaEvent(ByRef data() As Byte, ByRef CurBytepos As Integer, ByVal BeatN As Double) As Boolean

        Dim MetaEventType As MidiFile_Events
        ' e.g. type byte 0x51 becomes 0xFF51, the Tempo value.
        MetaEventType = data(CurBytepos) + &HFF00
        CurBytepos += 1

        Dim Length As Integer
        Dim SkipLength As Integer
        Dim NewMarker As Marker

        Dim NewEvent As MidiEvent
        Dim NewTempo As UInt32
        Dim newtimeSign As MidiEvent
        Dim newKeySign As MidiEvent

        Select Case MetaEventType
            Case MidiFile_Events.Text
                SkipLength = Get_VariableLength_Value(data, CurBytepos)
                ' Several text events accumulate into one string, each followed by a line break.
                Text &= ByteArrayToString(data, CurBytepos, SkipLength) & vbNewLine

            Case MidiFile_Events.Copyright
                Length = Get_VariableLength_Value(data, CurBytepos)
                Copyright = ByteArrayToString(data, CurBytepos, Length)

            Case MidiFile_Events.Marker
                SkipLength = Get_VariableLength_Value(data, CurBytepos)
                NewMarker = New Marker
                NewMarker.BeatN = BeatN
                NewMarker.Text = ByteArrayToString(data, CurBytepos, SkipLength)
                Markers.Add(NewMarker)

            Case MidiFile_Events.EndOfTrack
                ' Skips the length byte and returns True so the track loop stops.
                CurBytepos += 1
                Return True

            Case MidiFile_Events.Tempo
                ' Skips the length byte; the value is a 24-bit big-endian count of microseconds
                ' per quarter note.
                CurBytepos += 1

                NewTempo = data(CurBytepos + 2) + (data(CurBytepos + 1) * 256UI) + (data(CurBytepos) * 65536UI)

                NewEvent = New MidiEvent
                NewEvent.ID = GetEventID()
                NewEvent.BeatN = BeatN
                NewEvent.EventType = MidiEvent.MidiEvent_Type.Tempo

                'See: http://www.piclist.com/techref/io/serial/midi/tempo.html
                NewEvent.FloatData = (60 * (10 ^ 6)) / NewTempo

                CurBytepos += 3

                Tempo.Add(NewEvent)

            Case MidiFile_Events.TimeSignature
                newtimeSign = New MidiEvent
                newtimeSign.ID = GetEventID()
                newtimeSign.BeatN = BeatN
                newtimeSign.EventType = MidiEvent.MidiEvent_Type.TimeSignature
                ' Offset 0 is the length byte, so the four signature bytes start at offset 1 and 5
                ' bytes are consumed in all.
                newtimeSign.Data(0) = data(CurBytepos + 1)
                newtimeSign.Data(1) = data(CurBytepos + 2)
                newtimeSign.Data(2) = data(CurBytepos + 3)
                newtimeSign.Data(3) = data(CurBytepos + 4)
                CurBytepos += 5

                TimeSignature.Add(newtimeSign)

            Case MidiFile_Events.KeySignature
                newKeySign = New MidiEvent
                newKeySign.ID = GetEventID()
                newKeySign.BeatN = BeatN
                newKeySign.EventType = MidiEvent.MidiEvent_Type.KeySignature
                ' Length byte at offset 0, then two data bytes, so 3 bytes are consumed.
                newKeySign.Data(0) = data(CurBytepos + 1)
                newKeySign.Data(1) = data(CurBytepos + 2)
                CurBytepos += 3

                KeySignature.Add(newKeySign)

            Case Else
                'Skip the data of this event
                Length = Get_VariableLength_Value(data, CurBytepos)
                CurBytepos += System.Math.Min(Length, data.Length - CurBytepos)
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Decodes a MIDI variable-length number: 7 bits per byte, most significant first, with bit 7
    ''' set on every byte except the last. e.g. 81 48 gives 1 * 128 + 72 = 200 and advances
    ''' CurBytepos by 2. If none of the first four bytes ends the number, bytesFound stays 0 and
    ''' only the first byte is used. Reads past the array throw IndexOutOfRangeException, which
    ''' ImportFile catches.
    ''' </summary>
    Private Shared Function Get_VariableLength_Value(ByRef data() As Byte, ByRef CurBytepos As Integer) As Integer

        'Function to calculate variable value.
        'If bit7 = 0, value found
        'Else move next... and so on

        Dim temp As Integer
        Dim posLength As Integer
        Dim Result As Integer
        'Max length is 4 bytes. Add 1 to avoid complexity
        Dim Last_posLength = 4
        'Number of bytes for this value
        Dim bytesFound As Integer

        'Array with current value for each byte
        Dim [Partial](Last_posLength) As Integer

        'Get all bytes
        Dim n As Integer
        For n = 0 To Last_posLength - 1

            'Get first 7 bits of this byte
            temp = data(CurBytepos + n) And &H7F
            [Partial](n) = temp

            'Check if it's last byte to get
            If (data(CurBytepos + n) And &H80) = 0 Then

                'Last byte found
                bytesFound = n
                Exit For
            End If
        Next

        'Now get the real integer value
        For n = bytesFound To 1 Step -1
            'Get the current position
            Result += (System.Math.Pow(2, n * 7)) * [Partial](posLength)
            posLength += 1
        Next

        'Now add last value
        Result += [Partial](posLength)

        'Make the bytes pointer point the following data.
        CurBytepos += bytesFound + 1

        Return Result

    End Function


#Region "Global Midi shared data handlers"
    ''' <summary>
    ''' Big-endian 32-bit read that advances StartByteN by 4, e.g. 00 00 00 06 gives 6.
    ''' </summary>
    Private Shared Function ByteArrayToInt32(ByVal wArray() As Byte, ByRef StartByteN As Integer) As UInt32
        Dim Temp As UInt32
        'Calculate the value... by moving each byte to his position
        Temp = wArray(StartByteN + 3) + (wArray(StartByteN + 2) * 256UI) + (wArray(StartByteN + 1) * 65536UI) + (wArray(StartByteN) * 16777216UI)

        StartByteN += 4
        Return Temp

    End Function

    ''' <summary>
    ''' Big-endian 16-bit read that advances StartByteN by 2, e.g. 01 E0 gives 480.
    ''' </summary>
    Private Shared Function ByteArrayToInt16(ByVal wArray() As Byte, ByRef StartByteN As Integer) As UInt16
        Dim Temp As UInt16
        'Calculate the value... by moving each byte to his position
        Temp = wArray(StartByteN + 1) + (wArray(StartByteN) * 256)

        StartByteN += 2
        Return Temp

    End Function

    ''' <summary>
    ''' One character per byte. Running off the array end returns the characters read so far, with
    ''' StartByteN left just past the last byte read.
    ''' </summary>
    Private Shared Function ByteArrayToString(ByVal wArray() As Byte, ByRef StartByteN As Integer, ByVal BytesToRead As Integer) As String
        Dim Temp As String = ""
        If BytesToRead = 0 Then Return Temp
        Try
            Dim Index As Integer = StartByteN + BytesToRead - 1
            For i As Integer = StartByteN To Index
                Temp &= Chr(wArray(i))
                StartByteN += 1
            Next
        Catch ex As IndexOutOfRangeException

        End Try

        Return Temp
    End Function
#End Region


End Class
