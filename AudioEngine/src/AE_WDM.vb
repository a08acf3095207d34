' Runs the engine live through BASS on a system output device. Global_Init selects the output by
' name and registers two 16-bit output channels, plus a left and right float input channel for
' every recording device. Init pins those buffers, sizes the BASS buffer and opens the recording
' devices in use; Start pre-fills the output, starts recording and launches a worker thread.
' ThreadProc loops: it reads captured input, asks the engine for a buffer, interleaves the outputs
' and pushes them to a playback push stream, pausing while BASS still holds enough data.
' LoadDeviceList must run before Global_Init, which runs once per instance.
Imports AudioEngine.Bass
Imports System.Threading
Imports System.runtime.InteropServices

Public Class AE_WDM

    Public Shared WDM_SampleFreq As Integer = 44100

    ''' <summary>
    ''' -1000 marks that Global_Init has not run; Global_Init and Global_Free test for it.
    ''' </summary>
    Private DeviceN As Integer = -1000
    ''' <summary>
    ''' Half of the device buffers handed to bufferSwitch; this class only ever sets it to 0, so the
    ''' first half is always used.
    ''' </summary>
    Private CurBuffer As Integer = 0

    Public Shared WDMSettings As New WDM.WDMSettings
    Public Shared WDM_OutputDeviceList As List(Of String)

    ''' <summary>
    ''' Number of engine buffers written per pass of ThreadProc and in Start's pre-fill; Init also
    ''' derives the BASS buffer length from it.
    ''' </summary>
    Public Shared WDM_BufferMul As Integer = 6
    Public Shared WDM_VolumeFactor As Double = 1.0


    Public AudioEngine As AE

    Public LatencyMS As Integer

    Private totalInputDevices As Integer

    Private wThread As Thread
    Private outStream As Integer
    Private outArray() As Short

    Private endThread As Boolean


    Public Shared Sub LoadDeviceList()
        Dim di As BASS_DEVICEINFO
        Dim count As Integer

        WDM_OutputDeviceList = New List(Of String)
        WDM_OutputDeviceList.Clear()

        ' Enumeration starts at 1 because BASS device 0 is the no-sound device, so list index i
        ' corresponds to BASS device i+1.
        count = 1
        Do While (BASS_GetDeviceInfo(count, di) <> 0)
            Dim DeviceName As String = Marshal.PtrToStringAnsi(di.name)
            WDM_OutputDeviceList.Add(DeviceName)
            count = count + 1
        Loop
    End Sub


    Public Function Global_Init(ByVal hWnd As Integer) As Boolean
        If DeviceN <> -1000 Then Throw New Exception("Global_Init::WDM already initialized")
        ' Init Bass
        If WDM_OutputDeviceList Is Nothing Then
            Throw New Exception("Call LoadDeviceList First")
        End If

        ' If no name matches, DeviceN stays -1, which BASS_Init takes as the default device;
        ' BASS_GetDevice then reads back the real number.
        DeviceN = -1

        'Search device index by device name
        For i As Integer = 0 To WDM_OutputDeviceList.Count - 1
            ' Names are compared case-insensitively and the first match wins.
            If LCase(WDM_OutputDeviceList(i)) = LCase(WDMSettings.DeviceName) Then
                DeviceN = i + 1
                Exit For
            End If
        Next

        If BASS_Init(DeviceN, WDM_SampleFreq, Nothing, hWnd, Nothing) = 0 Then Return False
        DeviceN = BASS_GetDevice()


        ''=============
        Dim OutputDevice As New DeviceID
        OutputDevice.WDM_DeviceIndex = DeviceN
        OutputDevice.WDM_ChannelNumber = 0
        OutputDevice.Name = "Output L"
        OutputDevice.ASIO_SampleType = ASIO.ASIOSampleType.ASIOSTInt16LSB
        OutputDevice.AsioOutputOBJ = New ASIOReferenceCounter
        ' 22051 samples; the second half used by Init spans BufferSize to 2*BufferSize-1, so
        ' BufferSize can be at most 11025.
        OutputDevice.WDM_BufferArrayINT16 = New Short(22050) {}

        AE.ASIOOutputs.Add(OutputDevice)
        '===========================================
        OutputDevice = OutputDevice.Clone
        OutputDevice.WDM_ChannelNumber = 1
        OutputDevice.Name = "Output R"
        OutputDevice.AsioOutputOBJ = New ASIOReferenceCounter
        OutputDevice.WDM_BufferArrayINT16 = New Short(22050) {}

        AE.ASIOOutputs.Add(OutputDevice)
        '================================================

        ''====================
        'Loop on Input Devices

        Dim di As BassModule.BASS_DEVICEINFO
        Dim deviceNumber As Integer = 0

        ' Recording devices are numbered from 0; each adds a LEFT and a RIGHT DeviceID with the
        ' same WDM_DeviceIndex, which Init, Start and GetInputDevicesData use to treat the pair as
        ' one device.
        Do While BassModule.BASS_RecordGetDeviceInfo(deviceNumber, di) <> 0 ' lock the current device

            Dim latency As Integer = util_GetDeviceLatency(deviceNumber)
            Dim DeviceName As String = Marshal.PtrToStringAnsi(di.name)

            ''====================
            Dim InputDevice As New DeviceID
            InputDevice.WDM_RecordLatencyMS = latency
            InputDevice.isInput = True
            InputDevice.Name = DeviceName & " LEFT"
            InputDevice.WDM_DeviceIndex = deviceNumber
            InputDevice.WDM_ChannelNumber = 0
            InputDevice.ASIO_SampleType = ASIO.ASIOSampleType.ASIOSTFloat32LSB
            InputDevice.AsioInputOBJ = New ASIOReferenceCounter
            InputDevice.WDM_BufferArrayFLOAT = New Single(22050) {}
            AE.ASIOInputs.Add(InputDevice)
            '=========================
            InputDevice = InputDevice.Clone
            InputDevice.WDM_RecordLatencyMS = latency
            InputDevice.Name = DeviceName & " RIGHT"
            InputDevice.WDM_ChannelNumber = 1
            InputDevice.AsioInputOBJ = New ASIOReferenceCounter
            InputDevice.WDM_BufferArrayFLOAT = New Single(22050) {}
            AE.ASIOInputs.Add(InputDevice)

            deviceNumber = deviceNumber + 1
        Loop

        If True Then

            ' Count of recording devices; it sizes the arrays indexed by WDM_DeviceIndex in Start
            ' and GetInputDevicesData.
            totalInputDevices = deviceNumber

            ''=============
        End If

        ' Leaves device 0 current; Init and Global_Free select DeviceN themselves before using it.
        BASS_SetDevice(0)
        Return True

    End Function

    Private Function util_GetDeviceLatency(ByVal DeviceIndex As Integer) As Integer

        ' Returns 0 when the device cannot be initialized.
        util_GetDeviceLatency = 0

        BASS_RecordSetDevice(DeviceIndex)
        If (BASS_RecordInit(DeviceIndex)) Then
            ' start recording
            Dim RecordChannel As Integer = BASS_RecordStart(WDM_SampleFreq, 2, 256, Nothing, Nothing)
            BASS_ChannelPlay(RecordChannel, 0)
            System.Threading.Thread.Sleep(2)
            Dim t As Integer = System.Environment.TickCount
            ' verify that data is being captured
            Dim DummyBuffer As Integer
            ' With a null buffer and zero length, ChannelGetData reports how many bytes are
            ' buffered, so this spins until the first captured data arrives. The elapsed TickCount
            ' milliseconds, counted from after the 2 ms sleep, is the latency.
            Do

                DummyBuffer = BASS_ChannelGetData(RecordChannel, 0, 0)
            Loop While DummyBuffer = 0

            util_GetDeviceLatency = System.Environment.TickCount - t
            BASS_ChannelStop(RecordChannel)
            BASS_RecordFree()
        End If


    End Function

    Sub Global_Free()
        ' Does nothing if Global_Init never ran.
        If DeviceN = -1000 Then Return
        BASS_SetDevice(DeviceN)
        BASS_Free()
    End Sub

    Public Function Init(ByVal RunMode As AE.EngineRunMode_ENUM, ByVal SamplePosition As Integer) As Boolean
        ' Create output stream
        CurBuffer = 0
        If outStream <> 0 Then BASS_StreamFree(outStream)

        BASS_SetDevice(DeviceN)

        ' -1 as the procedure makes a push stream fed by PutDataToStream; any stream from a
        ' previous Init was freed first.
        outStream = BASS_StreamCreate(WDM_SampleFreq, 2, Nothing, -1, 0)
        If outStream = 0 Then Return False
        ''=========================================

        Dim totinit As Integer
        Dim i As BASS_INFO

        BASS_GetInfo(i)

        ' Starts from the latency BASS reports for the device, then adds the buffer length below.
        Me.LatencyMS = i.latency

        Dim b As Integer = AE.ASIO_BufferSize * WDM_BufferMul


        If b < i.minbuf Then
            WDM_BufferMul = ((b \ AE.ASIO_BufferSize) + 1) * AE.ASIO_BufferSize

            b = AE.ASIO_BufferSize * WDM_BufferMul
        End If

        ' Example: BufferSize 512 × 6 = 3072 samples at 44100 Hz is 69.66 ms, rounded to 70, so
        ' the update period becomes 70 \ 4 = 17 ms. ThreadProc reads this buffer setting back for
        ' its fill threshold.
        Dim bufms As Integer = CInt(b * (1000 / WDM_SampleFreq))

        BASS_SetConfig(BASS_ConfigValue.BASS_CONFIG_BUFFER, bufms)
        Me.LatencyMS = Me.LatencyMS + bufms

        Dim updateVariable As Integer = (CInt(b * (1000 / WDM_SampleFreq)) \ 5)
        BASS_SetConfig(BASS_ConfigValue.BASS_CONFIG_UPDATEPERIOD, CInt(b * (1000 / WDM_SampleFreq)) \ 4)
        ''=========================================

        BASS_SetDevice(0)
        GC.Collect(2, System.GCCollectionMode.Forced)

        For Loop_Input_Output = 1 To 2
            '1=INPUT,2=OUTPUT

            Dim DevList As List(Of DeviceID)
            If Loop_Input_Output = 1 Then
                DevList = AE.ASIOInputs
            Else
                DevList = AE.ASIOOutputs
            End If

            ' The arrays made in Global_Init stay pinned until Free or the next Init, so the
            ' ASIO_Buffer pointers stay valid while the engine and BASS write through them.
            For Each dev As DeviceID In DevList

                If Not dev.isInput Then

                    If dev.WDM_GCHandle.IsAllocated Then dev.WDM_GCHandle.Free()
                    dev.WDM_GCHandle = GCHandle.Alloc(dev.WDM_BufferArrayINT16, GCHandleType.Pinned)

                    dev.ASIO_Buffer(0) = Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayINT16, 0)
                    dev.ASIO_Buffer(1) = Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayINT16, AE.ASIO_BufferSize)
                Else

                    If dev.WDM_GCHandle.IsAllocated Then dev.WDM_GCHandle.Free()
                    dev.WDM_GCHandle = GCHandle.Alloc(dev.WDM_BufferArrayFLOAT, GCHandleType.Pinned)

                    dev.ASIO_Buffer(0) = Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayFLOAT, 0)
                    dev.ASIO_Buffer(1) = Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayFLOAT, AE.ASIO_BufferSize)

                    dev.AsioInputOBJ.Init(AE.ASIO_BufferSize)
                End If


            Next

        Next

        pvEndThread()
        wThread = New Thread(AddressOf ThreadProc)


        'Catalog Input Devices
        '================================================================

        For Each dev As DeviceID In AE.ASIOInputs

            ' Cleared so Start opens recording afresh.
            dev.WDM_RecordHandle = Nothing

            If dev.AsioInputOBJ.ReferenceCounter > 0 Then

                ' Both channels of a recording device share WDM_DeviceIndex, so the second init of
                ' that device fails with BASS_ERROR_ALREADY, which is accepted.
                If BASS_RecordInit(dev.WDM_DeviceIndex) = 0 Then
                    If BASS_ErrorGetCode() <> BASSErrors.BASS_ERROR_ALREADY Then
                        MsgBox("Error opening Input device")
                        Return False
                    End If
                End If

                dev.Initialized = True
                totinit = totinit + 1
            End If

        Next

        ' Catalog Outputs
        For Each dev As DeviceID In AE.ASIOOutputs

            If dev.AsioOutputOBJ.ReferenceCounter > 0 Then
                dev.Initialized = True
                totinit = totinit + 1
            End If

        Next

        ' -1 means no input or output is in use, and Init returns False.
        totinit = totinit - 1
        ReDim outArray(AE.ASIO_BufferSize * 2)

        If totinit = -1 Then
        Else
            Return True
        End If
        Return False


    End Function

    Private Sub pvEndThread()
        ' ThreadProc checks this flag only at the start of each pass, so a pass in progress
        ' finishes its writes and its wait first.
        endThread = True

        If wThread IsNot Nothing Then
            If wThread.IsAlive Then
                ' Waits at most 100 ms; the reference is dropped only if the thread was still
                ' running.
                wThread.Join(100)
                wThread = Nothing
            End If
        End If

    End Sub
    Public Function Free() As Boolean
        '=================================
        pvEndThread()

        For Loop_Input_Output = 1 To 2
            '1=INPUT,2=OUTPUT

            Dim DevList As List(Of DeviceID)
            If Loop_Input_Output = 1 Then
                DevList = AE.ASIOInputs
            Else
                DevList = AE.ASIOOutputs
            End If



            For Each dev As DeviceID In DevList
                'Unlock DX8 Buffers

                If dev.WDM_GCHandle.IsAllocated Then
                    dev.WDM_GCHandle.Free()
                End If


                ' Both channels of a device reach this, so RecordFree runs once per DeviceID of
                ' that device.
                If dev.isInput Then
                    BassModule.BASS_RecordSetDevice(dev.WDM_DeviceIndex)
                    BassModule.BASS_RecordFree()
                End If

            Next

        Next Loop_Input_Output
        '==========================================

        Return True
    End Function

    Public Function Start() As Boolean
        endThread = False
        ' The pre-fill runs synchronously so WDM_BufferMul buffers are queued before playback
        ' starts; asynchronous mode follows.
        AudioEngine.ASYNCMode = False

        CurBuffer = 0


        For i As Integer = 1 To WDM_BufferMul
            AudioEngine.bufferSwitch(CurBuffer, 1)
            InterleaveOutArray(CurBuffer)
            PutDataToStream(CurBuffer)
        Next

        AudioEngine.ASYNCMode = True

        ' Indexed by WDM_DeviceIndex; a zero entry means that device has no recording yet.
        Dim RecordHandle(totalInputDevices + 1) As Integer
        '=============
        'INPUT DEVICES

        For Each dev As DeviceID In AE.ASIOInputs

            If dev.Initialized And dev.WDM_RecordHandle = 0 Then

                ' The first channel of a device starts a stereo recording, where flag 256 asks
                ' BASS for float samples. The other channel reuses its handle, so one capture
                ' serves both.
                If RecordHandle(dev.WDM_DeviceIndex) = Nothing Then
                    BassModule.BASS_RecordSetDevice(dev.WDM_DeviceIndex)
                    dev.WDM_RecordHandle = BassModule.BASS_RecordStart(WDM_SampleFreq, 2, 256, 0, 0)
                    RecordHandle(dev.WDM_DeviceIndex) = dev.WDM_RecordHandle
                Else
                    dev.WDM_RecordHandle = RecordHandle(dev.WDM_DeviceIndex)
                End If

            End If

        Next

        '=========================
        Bass.BassModule.BASS_ChannelPlay(outStream, 0)

        ' A thread runs only once, and Stop drops it, so each Start makes its own.
        wThread = New Thread(AddressOf ThreadProc)
        wThread.Priority = ThreadPriority.AboveNormal
        wThread.Start()

        Return True
    End Function

    Public Function [Stop]() As Boolean

        ' Output stops before the thread is told to end; recording stops after.
        Bass.BassModule.BASS_ChannelStop(outStream)
        pvEndThread()

        For Each dev As DeviceID In AE.ASIOInputs
            ' Paired channels hold the same handle, so it is stopped once per channel; clearing it
            ' lets Start begin a new recording.
            If dev.WDM_RecordHandle <> 0 Then
                BassModule.BASS_RecordSetDevice(dev.WDM_DeviceIndex)
                BassModule.BASS_ChannelStop(dev.WDM_RecordHandle)
                dev.WDM_RecordHandle = 0
            End If
        Next

        Return True
    End Function

    Private Sub ThreadProc()

        Dim t As Integer

        Dim timeout As Integer

        ' Converts the BASS buffer length from ms to bytes of 16-bit stereo (× 44.1 samples per ms
        ' × 4 bytes) and keeps 80%; e.g. 70 ms gives about 9878 bytes.
        timeout = BassModule.BASS_GetConfig(BASS_ConfigValue.BASS_CONFIG_BUFFER)
        timeout = CInt(timeout * (WDM_SampleFreq / 1000) * 4 * 0.8)

        Do While Not endThread
            Dim i As Integer
            For i = 1 To WDM_BufferMul
                GetInputDevicesData(AE.ASIO_BufferSize)
                AudioEngine.bufferSwitch(CurBuffer, 1)
                InterleaveOutArray(CurBuffer)
                PutDataToStream(CurBuffer)
            Next

            t = System.Environment.TickCount
            ' Writing pauses while more than the threshold is still queued, polling every 1 ms; if
            ' it stays above for more than 2000 ms the thread exits altogether.
            Do While pvGetBassFilledBufferBytes(outStream) > timeout
                System.Threading.Thread.Sleep(1)
                If (System.Environment.TickCount - t) > 2000 Then
                    GoTo s
                End If

            Loop

        Loop
s:
    End Sub

    Private Function pvGetBassFilledBufferBytes(ByVal handle As Integer) As Integer
        ' Never assigned, so it stays a null pointer; with zero length StreamPutData adds nothing
        ' and only returns the queued byte count.
        Static emptyBuffer As IntPtr
        ' The lock keeps both counts consistent; their sum is everything written but not yet
        ' played, i.e. bytes in the playback buffer plus bytes still queued.
        BassModule.BASS_ChannelLock(handle, 1)
        pvGetBassFilledBufferBytes = BassModule.BASS_ChannelGetData(handle, 0, 0) + BassModule.BASS_StreamPutData(handle, emptyBuffer, 0)
        BassModule.BASS_ChannelLock(handle, 0)
    End Function

    Private Sub GetInputDevicesData(ByVal RequestedSamples As Integer)

        ' Marks recording devices already read in this call, indexed by WDM_DeviceIndex, so a
        ' device shared by two channels is read once.
        Dim FeedHandlePrev(totalInputDevices + 1) As Boolean


        For Each dev As DeviceID In AE.ASIOInputs

            If dev.Initialized And dev.WDM_RecordHandle <> 0 Then

                If Not FeedHandlePrev(dev.WDM_DeviceIndex) Then

                    BassModule.BASS_RecordSetDevice(dev.WDM_DeviceIndex)

                    ' Reads RequestedSamples interleaved float frames (two floats each) into this
                    ' channel's float buffer from element 0.
                    Dim BytesRead As Integer = BassModule.BASS_ChannelGetData(dev.WDM_RecordHandle, dev.ASIO_Buffer(0), (RequestedSamples * AE.FloatSize * 2))

                    Dim LeftBuf(), RightBuf() As Single
                    Dim otherChanIndex As Integer

                    ' The channel being processed supplies one side; the loop below finds its
                    ' partner with the same device index for the other side.
                    If dev.WDM_ChannelNumber = 0 Then
                        LeftBuf = dev.AsioInputOBJ.Buffer
                        otherChanIndex = 1
                    Else
                        RightBuf = dev.AsioInputOBJ.Buffer
                        otherChanIndex = 0
                    End If

                    'Find other channel
                    For Each otherdev As DeviceID In AE.ASIOInputs
                        If otherdev.WDM_DeviceIndex = dev.WDM_DeviceIndex And otherdev.WDM_ChannelNumber = otherChanIndex Then
                            If otherChanIndex = 0 Then
                                LeftBuf = otherdev.AsioInputOBJ.Buffer
                            Else
                                RightBuf = otherdev.AsioInputOBJ.Buffer
                            End If
                            Exit For
                        End If
                    Next

                    'interleave
                    Dim sb As Integer = 0
                    Dim i As Integer = 0
                    With dev
                        ' De-interleaves: for data L0,R0,L1,R1, LeftBuf gets L0,L1 and RightBuf
                        ' gets R0,R1.
                        While sb < RequestedSamples
                            LeftBuf(sb) = .WDM_BufferArrayFLOAT(i)  'Left channel
                            RightBuf(sb) = .WDM_BufferArrayFLOAT(i + 1)  'right channel
                            sb = sb + 1

                            i = i + 2
                        End While
                    End With

                    FeedHandlePrev(dev.WDM_DeviceIndex) = True
                End If

            End If

        Next
        '=============
    End Sub


    Private Sub InterleaveOutArray(ByVal BufferIndex As Integer)
        ' Alternates samples from both input buffers

        Dim i, j As Integer
        Dim dev As DeviceID

        Dim LengthV As Integer = (AE.ASIO_BufferSize * (BufferIndex + 1)) - 1

        dev = AE.ASIOOutputs(0)

        i = 0
        For j = (AE.ASIO_BufferSize * BufferIndex) To LengthV
            ' Samples are scaled by WDM_VolumeFactor; CShort rounds and throws OverflowException
            ' once the result leaves the Int16 range, e.g. 30000 × 1.5 = 45000.
            outArray(i) = CShort(dev.WDM_BufferArrayINT16(j) * WDM_VolumeFactor)
            i = i + 2
        Next
        dev = Nothing

        dev = AE.ASIOOutputs(1)

        i = 1
        For j = (AE.ASIO_BufferSize * BufferIndex) To LengthV
            outArray(i) = CShort(dev.WDM_BufferArrayINT16(j) * WDM_VolumeFactor)
            i = i + 2
        Next

        dev = Nothing


    End Sub

    Private Sub PutDataToStream(ByVal BufferIndex As Integer)
        Dim h As GCHandle = GCHandle.Alloc(outArray, GCHandleType.Pinned)

        ' Queues BufferSize stereo 16-bit frames (BufferSize*4 bytes) onto the playback push
        ' stream; the array is pinned only for this call.
        BassModule.BASS_StreamPutData(outStream, Marshal.UnsafeAddrOfPinnedArrayElement(outArray, 0), AE.ASIO_BufferSize * 4)

        h.Free()
    End Sub


End Class
