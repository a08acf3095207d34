' Plays MIDI events through the Windows multimedia MIDI output API on a timing thread. Init clears
' the queue, resets the clock, opens the device chosen by CurDeviceID, initializes each input and
' creates the thread. Start starts the inputs, the Stopwatch and the thread, so Init must come
' before every Start. ReadInputs pulls each input's events per block, shifts them by the running
' sample count and sorts them into PendingEvents; threadPROC sends each event once elapsed time
' converted to samples reaches its position. ThreadLock guards PendingEvents between the two
' threads, Stop ends the thread, and Free also closes the device.
Imports System.Threading
Imports System.Runtime.InteropServices

Public Class MidiWinMMOutput
    Private Declare Function midiOutClose Lib "winmm" ( _
    ByVal hMidiOut As Integer) As Integer

    Private Declare Function midiOutOpen Lib "winmm" ( _
    ByRef lphMidiOut As Integer, _
    ByVal uDeviceID As Integer, _
    ByVal dwCallback As Integer, _
    ByVal dwInstance As Integer, _
    ByVal dwFlags As Integer) As Integer

    Private Declare Function midiOutShortMsg Lib "winmm" ( _
    ByVal hMidiOut As Integer, _
    ByVal dwMsg As Integer) As Integer
    ''' <summary>
    ''' Result codes from midiOutOpen; Init names the stored code with Enum.GetName, which yields
    ''' Nothing for codes not listed here.
    ''' </summary>
    Private Enum MidiOpenError_ENUM As Integer
        MMSYSERR_BASE = 0
        MMSYSERR_BADDEVICEID = 2
        MMSYSERR_ALLOCATED = 4
        MMSYSERR_NOMEM = 7
        MMSYSERR_INVALPARAM = 11
        MIDIERR_BASE = 64
        MIDIERR_NODEVICE = 68
    End Enum
    Private wThread As System.Threading.Thread
    Private ThreadLock As New Object
    Private MidiOpenError As MidiOpenError_ENUM
    Private clock As New Stopwatch

    Private Declare Function midiOutGetNumDevs Lib "winmm" () As Integer

    Private Declare Function midiOutSetVolume Lib "winmm" ( _
    ByVal uDeviceID As Integer, _
    ByVal vol As Integer) As Integer

    Private Declare Function midiOutGetVolume Lib "winmm" ( _
    ByVal uDeviceID As Integer, _
    ByRef vol As Integer) As Integer


    ''' <summary>
    ''' Marshalled as two shorts, an integer and a 60-character array; MidiGetDevices reads only the
    ''' character array.
    ''' </summary>
    Public Structure midioutcaps
        Dim wMid As Short
        Dim wPid As Short
        Dim version As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=60), VBFixedString(60)> Dim stuff() As Char
    End Structure

    Private Declare Function midiOutGetDevCaps Lib "winmm" Alias "midiOutGetDevCapsA" ( _
    ByVal uDeviceID As Integer, _
    ByRef lcaps As midioutcaps, _
    ByVal wSize As Integer) As Integer


    ''' <summary>
    ''' Scratch values read by pvSendMidiMsg; each helper sub sets all three before sending.
    ''' </summary>
    Private MidiStatusByte As Integer
    Private MidiDataByte1 As Integer
    Private MidiDataByte2 As Integer
    Private hMidiOut As Integer = 0
    Public TotalMidiDevices As Integer
    ''' <summary>
    ''' Slot i+1 holds the name for device ID i, so slot 0 is for ID -1 and the 21 slots cover IDs
    ''' -1 through 19.
    ''' </summary>
    Public MidiDeviceName(20) As String
    Public wDeviceID As Integer = -1
    Public DelaySamples As Integer = 0
    Public Inputs As New List(Of MidiDataFlow_ParentClass)

    Private PendingEvents As New List(Of RawMidiEvent)
    ''' <summary>
    ''' Samples handed out since Init; ReadInputs adds this to each event's block-relative position,
    ''' so queue positions count from Init.
    ''' </summary>
    Private PlaybackSampleN As Int64

    Public ErrorString As String
    Private EndThread As Boolean
    Private StartSampleN As Long

    ''' <summary>
    ''' Samples per millisecond; example: 44100 Hz gives 44.1.
    ''' </summary>
    Private MillisecondFactor As Double

    ''' <summary>
    ''' Clears the queue and resets the Stopwatch under ThreadLock, then opens the device and
    ''' initializes the inputs. A new Thread is created only when none exists or the previous one
    ''' has ended, because a Thread can be started only once. A device that is already open is kept.
    ''' </summary>
    Public Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer) As Boolean
        SyncLock ThreadLock
            PendingEvents.Clear()
            clock.Reset()

            PlaybackSampleN = 0
            Me.StartSampleN = StartSampleN
            MillisecondFactor = EngineSampleRate / 1000

            ErrorString = ""
            ' On failure, no input is initialized and no thread is created, so Start must not
            ' follow a failed first Init.
            If Not MidiOpenDevice(CurDeviceID) Then
                ErrorString = "Error opening midi device" & vbNewLine & System.Enum.GetName(GetType(MidiOpenError_ENUM), MidiOpenError)
                Return False
            End If

            For Each Input As MidiDataFlow_ParentClass In Inputs
                Input.Init(StartSampleN, BufferSize_Samples, EngineSampleRate)
            Next

            If wThread Is Nothing OrElse wThread.IsAlive = False Then
                EndThread = False
                wThread = New System.Threading.Thread(AddressOf threadPROC)
            End If
        End SyncLock

        Init = True
    End Function



    ''' <summary>
    ''' Polls about once per millisecond. It sends every due event from the head of the queue and
    ''' stops at the first one not yet due. Example at 44100 Hz: an event at sample 4410 goes out
    ''' once the clock reads 100 ms.
    ''' </summary>
    Private Sub threadPROC()
        While EndThread = False
            SyncLock ThreadLock
                Do While PendingEvents.Count > 0
                    If PendingEvents(0).RelativeSamplePos <= clock.ElapsedMilliseconds * MillisecondFactor Then
                        With PendingEvents(0)
                            SendMidiMsg(.RawData(0), .RawData(1), .RawData(2))
                        End With
                        PendingEvents.RemoveAt(0)
                    Else
                        Exit Do
                    End If
                Loop
            End SyncLock
            ' Sleeping outside the lock lets ReadInputs merge events between polls.
            System.Threading.Thread.Sleep(1)
        End While
    End Sub

    ''' <summary>
    ''' Inputs are asked for data outside the lock; ThreadLock is held only while merging their
    ''' events, so the timing thread waits just for that step.
    ''' </summary>
    Public Sub ReadInputs(ByVal SampleNumber As Int64, ByVal RequestedSamples As Integer)
        For Each Input As MidiDataFlow_ParentClass In Inputs
            Input.RequestData(SampleNumber, RequestedSamples)
        Next

        SyncLock ThreadLock
            For Each Input As MidiDataFlow_ParentClass In Inputs
                For Each evt In Input.RawEvents
                    Dim evt2 As RawMidiEvent = evt.Clone
                    ' Shifts the position from block-relative to Init-relative.
                    evt2.RelativeSamplePos += PlaybackSampleN
                    PendingEvents.Add(evt2)
                Next
            Next
            ' threadPROC inspects only the head, so it relies on this sort, by RawMidiEvent's
            ' default comparison, putting earlier positions first.
            PendingEvents.Sort()
        End SyncLock

        ' Advanced after the merge, so the next block's events are offset past this one; example:
        ' after two 512-sample blocks, events in the third block start at 1024.
        PlaybackSampleN += RequestedSamples

    End Sub


    Public Function Start() As Boolean
        Start = True
        For Each Input As MidiDataFlow_ParentClass In Inputs
            ' And, unlike AndAlso, evaluates both sides, so every input is started even after one
            ' fails; the clock and thread start whatever the result.
            Start = Start And Input.Start()
        Next
        clock.Start()
        wThread.Start()
    End Function

    ''' <summary>
    ''' Waits at most 2 seconds for the thread and keeps the Thread object; the next Init replaces
    ''' it once it has ended.
    ''' </summary>
    Public Function [Stop]() As Boolean
        For Each Input As MidiDataFlow_ParentClass In Inputs
            Input.Stop()
        Next
        clock.Stop()
        EndThread = True
        wThread.Join(2000)
        [Stop] = True
    End Function

    ''' <summary>
    ''' Ends a running thread with a 1-second wait and drops it, then closes the device.
    ''' </summary>
    Public Function Free() As Boolean
        If wThread IsNot Nothing AndAlso wThread.IsAlive = True Then
            EndThread = True
            wThread.Join(1000)
            wThread = Nothing
        End If

        MidiCloseDevice()
    End Function

    Public Property CurDeviceID() As Integer
        Get
            CurDeviceID = wDeviceID
        End Get
        Set(ByVal value As Integer)
            ' The ID can change only while no handle is open, so Free or MidiCloseDevice must come
            ' first.
            If hMidiOut <> 0 Then Throw New System.Exception("MidiWinMMOutput::CurDeviceID (Set)" & vbNewLine & "Midi device already Open")
            wDeviceID = value
        End Set
    End Property


    ''' <summary>
    ''' A nonzero handle counts as open, and then True is returned without reopening, even for a
    ''' different DeviceID. Any nonzero result from midiOutOpen stays in MidiOpenError for Init's
    ''' message.
    ''' </summary>
    Public Function MidiOpenDevice(ByVal DeviceID As Integer) As Boolean
        If hMidiOut Then
            MidiOpenDevice = True
            Exit Function
        End If
        MidiOpenError = midiOutOpen(hMidiOut, DeviceID, 0&, 0&, 0&)
        If MidiOpenError <> MidiOpenError_ENUM.MMSYSERR_BASE Then 'Failed
            MidiOpenDevice = False
            Exit Function
        End If
        wDeviceID = DeviceID
        MidiOpenDevice = True
    End Function

    Public Sub MidiCloseDevice()
        Call midiOutClose(hMidiOut)
        hMidiOut = 0
    End Sub

    Public Sub SendMidiMsg(ByVal MidiStatusByte As Integer, ByVal MidiDataByte1 As Integer, ByVal MidiDataByte2 As Integer)
        ' Packs the status into the low byte, data 1 into the second and data 2 into the third;
        ' example: &H90, 60, 100 gives 6569104.
        Call midiOutShortMsg(hMidiOut, MidiDataByte1 * 256 + MidiStatusByte + MidiDataByte2 * 256 * 256)
    End Sub

    ''' <summary>
    ''' Sends controller &amp;H78 with value 0 on all 16 channels, the same message
    ''' TEST_MidiMuteChannel sends for one channel.
    ''' </summary>
    Public Sub MidiAllNotesOff()
        For Channel As Integer = 0 To 15
            MidiStatusByte = &HB0 + Channel
            MidiDataByte2 = 0
            MidiDataByte1 = &H78
            pvSendMidiMsg()
        Next
    End Sub

    ''' <summary>
    ''' For each ID, reads the capabilities and keeps the name text up to the first null character,
    ''' after trimming spaces.
    ''' </summary>
    Public Sub MidiGetDevices()
        Dim res As Integer
        Dim x As Integer
        Dim sname As String
        Dim l As Integer
        Dim wDevices As Integer

        Call System.Array.Clear(MidiDeviceName, 0, MidiDeviceName.Length)
        wDevices = midiOutGetNumDevs
        TotalMidiDevices = wDevices
        Dim caps As midioutcaps
        ' Starting at -1 queries that ID as well as the counted devices 0 to wDevices-1.
        For i As Integer = -1 To wDevices - 1
            res = midiOutGetDevCaps(i, caps, 60)
            sname = New String(caps.stuff)


            MidiDeviceName(i + 1) = LTrim(RTrim(sname))
            l = InStr(MidiDeviceName(i + 1), vbNullChar)
            If l > 0 Then MidiDeviceName(i + 1) = Mid$(MidiDeviceName(i + 1), 1, l - 1)


        Next i
    End Sub
    Private Sub pvSendMidiMsg()
        Dim t As Integer
        Dim a As Integer
        t = MidiDataByte1 * 256 + MidiStatusByte
        a = MidiDataByte2 * 256 * 256
        Call midiOutShortMsg(hMidiOut, t + a)
    End Sub

    Public Sub TEST_MidiNote(ByVal MidiChannelOut As Integer, ByVal n As Integer, ByVal MidiVelocity As Integer)
        ' The channel is added to the status byte, so it is expected in the range 0 to 15.
        MidiStatusByte = &H90 + MidiChannelOut
        MidiDataByte2 = MidiVelocity
        MidiDataByte1 = n
        pvSendMidiMsg()
    End Sub
    Public Sub TEST_MidiNoteOff(ByVal MidiChannelOut As Integer, ByVal n As Integer, ByVal MidiVelocity As Integer)
        MidiStatusByte = &H80 + MidiChannelOut
        MidiDataByte2 = MidiVelocity
        MidiDataByte1 = n
        pvSendMidiMsg()
    End Sub
    Public Sub TEST_MidiSetChannelPatch(ByVal MidiChannelOut As Integer, ByVal newpatch As Integer)
        MidiStatusByte = &HC0 + MidiChannelOut
        MidiDataByte1 = newpatch
        MidiDataByte2 = 0
        pvSendMidiMsg()
    End Sub

    Public Sub TEST_MidiSetChannelPan(ByVal MidiChannelOut As Integer, ByVal value As Integer)
        MidiStatusByte = &HB0 + MidiChannelOut
        MidiDataByte2 = value
        MidiDataByte1 = &HA 'Pan
        pvSendMidiMsg()
    End Sub

    Public Sub TEST_MidiSetChannelVolume(ByVal MidiChannelOut As Integer, ByVal value As Integer)
        MidiStatusByte = &HB0 + MidiChannelOut
        MidiDataByte2 = value
        MidiDataByte1 = &H7 'volume
        pvSendMidiMsg()
    End Sub



    Public Sub TEST_MidiMuteChannel(ByVal ChannelN As Integer)
        ' Masking keeps the low four bits, so channel 17 becomes 1 instead of altering the status
        ' byte.
        MidiStatusByte = &HB0 + (ChannelN And &HF)
        MidiDataByte2 = 0
        MidiDataByte1 = &H78 'mute
        pvSendMidiMsg()

    End Sub

End Class 'MidiWinMMOutput
