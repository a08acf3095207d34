' Drives a mixing audio engine. Process-wide setup opens either an ASIO driver or a WDM device
' through the Bass library, and each engine instance then initializes its channel graph, starts
' the driver and renders one buffer per driver callback. On each ASIO buffer switch, captured
' input samples are converted to float and GenerateOutputData pulls data through the stages in a
' fixed order: MIDI channels, VST instruments, inputs, subgroups, auxiliaries, masters and
' outputs. The output buffers are then converted back into the driver's sample format. A tempo
' clock maps sample positions to beats so that a loop region can split one buffer into two
' requests. Calls must follow the order Global_Init, Init, Start, Stop, Free.
Imports AudioEngine.Bass
Imports AudioEngine.ASIO
Imports System.IO

''' <summary>
''' Shared members hold driver-wide state: the driver list, driver mode, sample rate, buffer size
''' and device channel entries. Instance members hold one engine's channel lists, transport position
''' and run mode, and the instance methods serve as the driver callbacks.
''' </summary>
Public Class AE
    Private debug_counter As Integer
    Private debug_counter2 As Integer
    Private debug_sum As Integer
    Private debug_prevGCcount As Integer

    ''' <summary>
    ''' Global_Init sets this to the stage it is working on before each risky step, so after a False
    ''' return it names where setup stopped. The path where ASIO is already initialized sets a
    ''' message but returns True, so check the return value first.
    ''' </summary>
    Public Shared Global_Init_ERRORMSG As String
    Public Shared wGlobal_Initialized As Boolean
    ''' <summary>
    ''' Guards the render callback. TryEnter makes a callback that arrives while the previous one is
    ''' still rendering return at once instead of queuing behind it.
    ''' </summary>
    Private bufferSwitch_Lock As New Object
    ''' <summary>
    ''' Raised for the length of a render callback and read by IsSwitchingBuffers. It is changed
    ''' only through Interlocked because the driver thread writes it while other threads read it.
    ''' </summary>
    Private InsideBufferSwitch As Integer = 0
    ''' <summary>
    ''' Tempo-map index handed to GetBeatN_From_Sample when the callback computes the shared beat
    ''' position. It is kept apart from MidiClock_TempoMapI, which the render path uses for its own
    ''' conversions.
    ''' </summary>
    Private PrevTempoMapI As Integer = 0
    Private Declare Function GetCurrentThreadId Lib "kernel32" Alias "GetCurrentThreadId" () As Integer

    Private Declare Function GetCurrentThread Lib "kernel32" () As IntPtr
    Private Declare Function SetThreadAffinityMask Lib "kernel32" _
      (ByVal hThread As IntPtr, _
       ByVal dwThreadAffinityMask As IntPtr) As IntPtr

#Region "Audio data request initialization"
    ''' <summary>
    ''' Each delegate type takes the start sample and sample count of one request plus the object to
    ''' process, so BeginInvoke can run that object's processing on a pool thread.
    ''' </summary>
    Private Delegate Sub RequestMidiDataDelegate(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal totalChannels As Integer)
    Private Delegate Sub RequestAudioChannelDataDelegate(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal AudioChannel As AudioChannel)
    Private Delegate Sub RequestOutputDataDelegate(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal OutputChannel As OutputChannel)
    Private Delegate Sub RequestVSTInstrumentDataDelegate(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal vst As VSTFx)

    ''' <summary>
    ''' Delegate instances are bound once to the PROC_ wrappers, so dispatching a stage in every
    ''' callback does not create new delegate objects.
    ''' </summary>
    Private RequestInputData As RequestAudioChannelDataDelegate = AddressOf PROC_RequestData
    Private RequestVstInstrumentData As RequestVSTInstrumentDataDelegate = AddressOf PROC_RequestVSTInstrumentData
    Private RequestOutputData As RequestOutputDataDelegate = AddressOf PROC_RequestOutputData
    Private RequestSubGroupData As RequestAudioChannelDataDelegate = AddressOf PROC_RequestSubGroupData
    Private RequestAuxData As RequestAudioChannelDataDelegate = AddressOf PROC_RequestAuxData
    Private RequestMasterData As RequestAudioChannelDataDelegate = AddressOf PROC_RequestMasterData
    ''' <summary>
    ''' Tempo-map index used by GenerateOutputData for its sample-to-beat and beat-to-sample
    ''' conversions. Init seeds it from MidiClock.SetPosition.
    ''' </summary>
    Dim MidiClock_TempoMapI As Integer
    ''' <summary>
    ''' Async results of the current stage, indexed by channel position. A stage grows the array by
    ''' 100 spare slots when its channel count exceeds it, and GenerateOutputData clears it at the
    ''' end of each cycle.
    ''' </summary>
    Private AsyncProcs(100) As IAsyncResult
    ''' <summary>
    ''' Each stage resizes this to exactly one handle per channel before it dispatches, because
    ''' WaitHandle.WaitAll needs every entry filled.
    ''' </summary>
    Private AsyncProcsWaitHandle(100) As Threading.WaitHandle
    Public Debug_EllapsedTime As New List(Of Integer)
    ''' <summary>
    ''' When True, every channel of a stage is started with BeginInvoke and the stage blocks until
    ''' all have finished. When False, the stage calls the channels one after another on the driver
    ''' thread.
    ''' </summary>
    Public ASYNCMode As Boolean = True

#End Region

    ''' <summary>
    ''' Raised by MessageToHost_PROC. A handler answers by writing to the ByRef ReturnValue.
    ''' </summary>
    Public Event evMessageToHost(ByVal Message As MessageToHostENUM, ByRef ReturnValue As Integer)
    ''' <summary>
    ''' Delegate form of MessageToHost_PROC, so other components can ask the host something and
    ''' receive the handler's answer.
    ''' </summary>
    Public MessageToHost As Delegate_MessageToHost = AddressOf MessageToHost_PROC

    ''' <summary>
    ''' Folder of this assembly. Global_Init and DEBUG_BassInit make it the current directory before
    ''' they call into Bass.
    ''' </summary>
    Public Shared DLLPath As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

    Public Enum MessageToHostENUM
        CanEnableInput
        StopEngine
    End Enum
    Public Delegate Function Delegate_MessageToHost(ByVal Message As MessageToHostENUM) As Integer
    Public Delegate Function Delegate_LoopMessage(ByVal Message As Integer) As Integer 'MCI_INFO msg

    ''' <summary>
    ''' Loop region measured in beats. When Enabled, GenerateOutputData wraps playback from EndBeatN
    ''' back to StartBeatN in the middle of a buffer.
    ''' </summary>
    Public Class LoopClass
        Public Enabled As Boolean
        Public StartBeatN, EndBeatN As Double
    End Class

    ''' <summary>
    ''' The order of the values matters because the engine compares run modes with "&lt;". Playback
    ''' and Recording sit below Idle and feed the recorder. Everything below FastBounce, which
    ''' includes Idle and Bounce, runs through a real driver.
    ''' </summary>
    Public Enum EngineRunMode_ENUM
        Playback
        Recording
        Idle
        Bounce
        FastBounce
    End Enum

    ''' <summary>
    ''' WDM_KS_Mode and ASIO_Mode are aliases with the same values as WDM and ASIO, so a setting
    ''' stored under either name matches the comparisons in this class.
    ''' </summary>
    Public Enum DriverMode_Enum
        WDM
        ASIO
        ' The names the settings dialog stores.
        WDM_KS_Mode = WDM
        ASIO_Mode = ASIO
    End Enum

    ''' <summary>
    ''' Fixed rate used by DEBUG_BassInit instead of the configurable SampleRate.
    ''' </summary>
    Public Const DEBUG_SampleRate As Integer = 44100
    ''' <summary>
    ''' 22050 samples is half a second at 44100 Hz.
    ''' </summary>
    Public Const MaxBufferSize_SAMPLES As Integer = 22050
    ''' <summary>
    ''' Bytes in one 32-bit float sample.
    ''' </summary>
    Public Const FloatSize As Integer = 4

    Private Shared ASIOObj As AsioClass
    ''' <summary>
    ''' The ASIO drivers are enumerated once, when the class is first used. The result may be
    ''' Nothing, which Global_Init checks before walking it.
    ''' </summary>
    Private Shared ASIODrivers As ASIOModule.ASIODriver() = ASIOModule.GetAsioDrivers()
    ''' <summary>
    ''' Filled by Global_Init with each driver's description. ASIOSettings.DriverName is matched
    ''' against these same descriptions when a driver is chosen.
    ''' </summary>
    Public Shared ASIODriversList As New List(Of String)
    Public Shared ASIOSettings As New ASIOSettings
    Public Shared DriverMode As DriverMode_Enum = DriverMode_Enum.WDM

    ''' <summary>
    ''' The setter only stores the value. A new rate takes effect at the next Global_Init, for Bass
    ''' and the ASIO driver, and at the next Init, for the channels and the tempo clock.
    ''' </summary>
    Private Shared wSampleRate As Integer = 44100
    Public Shared Property SampleRate() As Integer
        Get
            Return wSampleRate
        End Get
        Set(ByVal value As Integer)
            wSampleRate = value
        End Set
    End Property
    ''' <summary>
    ''' Samples per channel per callback, used by every channel Init, every format conversion and
    ''' every recorder request. Global_Init_Asio replaces it with the driver's preferred size when
    ''' the driver rejects the configured one.
    ''' </summary>
    Public Shared ASIO_BufferSize As Integer = 1024

    ''' <summary>
    ''' Per-channel device entries rebuilt by Global_Init_Asio. The reference counter on each entry
    ''' decides whether InitAsio asks the driver for buffers on that channel.
    ''' </summary>
    Public Shared ASIOInputs As New List(Of DeviceID)
    Public Shared ASIOOutputs As New List(Of DeviceID)

    Public Shared mainHWND As Integer

    Shared Function Global_Init(ByVal hWnd As Integer) As Boolean
        ' The current directory points at this assembly's folder before any Bass call is made.
        My.Computer.FileSystem.CurrentDirectory = DLLPath
        If Not ASIODrivers Is Nothing Then
            For Each drv As ASIOModule.ASIODriver In ASIODrivers
                ASIODriversList.Add(drv.Description)
            Next drv
        End If
        ' Preset so that the early False returns below leave a message naming the Bass stage.
        Global_Init_ERRORMSG = "Error initializing bass"
        Try
            ' Calling into the encoder add-on checks that the Bass libraries can be loaded. A load
            ' failure surfaces as an exception, which extends the message and returns False.
            Bass.BASSenc.BASS_Encode_GetVersion()
        Catch ex As Exception
            Global_Init_ERRORMSG &= vbCrLf & "Bass DLL not found"
            Return False
        End Try
        ' If Bass reports that it is already initialized, it is freed and initialized once more.
        ' Any other error, or a failure on the second attempt, returns False.
        If BassModule.BASS_Init(0, wSampleRate, 256, hWnd, 0) = 0 Then
            If BassModule.BASS_ErrorGetCode = BassModule.BASSErrors.BASS_ERROR_ALREADY Then
                BassModule.BASS_Free()
            Else
                Return False
            End If
            If BassModule.BASS_Init(0, wSampleRate, 256, hWnd, 0) = 0 Then Return False
        End If
        ' The WDM device list is loaded in both driver modes.
        AE_WDM.LoadDeviceList()
        If DriverMode = DriverMode_Enum.ASIO Then
            ' Only the first call in ASIO mode opens a driver. Later calls return True and leave
            ' the open driver as it is.
            If ASIOObj Is Nothing Then
                ASIOObj = New AsioClass
                Global_Init_ERRORMSG = "Error initializing ASIO Driver"
                If Not ASIODrivers Is Nothing Then
                    For Each drv As ASIOModule.ASIODriver In ASIODrivers
                        ' The first driver whose description equals the configured name and which
                        ' opens successfully is used. If no driver matches or opens, the loop ends
                        ' and the function returns False with the ASIO error message.
                        If drv.Description = ASIOSettings.DriverName AndAlso Global_Init_Asio(drv, hWnd) Then
                            Global_Init_ERRORMSG = ""
                            wGlobal_Initialized = True
                            Return True
                        End If
                    Next drv
                End If
            Else
                Global_Init_ERRORMSG = "ASIO Driver already initialized"
                Return True
            End If
            Return False
        Else
            ' In WDM mode, a failure reports the current Bass error code in the message.
            If WDMObj.Global_Init(0) = False Then
                Global_Init_ERRORMSG = "Error initializing device: " & BassModule.BASS_ErrorGetCode()
                Return False
            End If
            Global_Init_ERRORMSG = ""
            wGlobal_Initialized = True
            Return True
        End If
    End Function

    Public Shared ReadOnly Property Global_Initialized() As Boolean
        Get
            Return wGlobal_Initialized
        End Get
    End Property

    ''' <summary>
    ''' Opens one ASIO driver, settles the buffer size and sample rate, and rebuilds ASIOInputs and
    ''' ASIOOutputs from the driver's channel info.
    ''' </summary>
    Private Shared Function Global_Init_Asio(ByVal wDriver As ASIOModule.ASIODriver, ByVal hWnd As Integer) As Boolean

        ' The driver's CLSID string becomes the GUID that ASIOInit uses to create the driver.
        Dim asioDriverGuid As Guid = New Guid(wDriver.CLSID)

        ' Exit Function leaves the Boolean at its default, so a failed open returns False.
        If Not ASIOObj.ASIOInit(asioDriverGuid, 0) Then Exit Function

        ' A rejected buffer size is replaced by the driver's preferred size, so later code can use
        ' ASIO_BufferSize as the driver's accepted size.
        If Not ASIOObj.ValidBufferSize(ASIO_BufferSize) Then
            ASIO_BufferSize = ASIOObj.Buffer_preferredSize
        End If
        ' ASE_OK leads to setting the rate, which throws if the driver refuses it. ASE_NoClock and
        ' ASE_NotPresent return False. Any other result falls through and keeps the driver's
        ' current rate.
        Dim Err As ASIOError = ASIOObj.ASIOCanSampleRate(ASIOObj.This, SampleRate)
        Select Case Err
            Case ASIOError.ASE_OK
                If ASIOObj.ASIOSetSampleRate(ASIOObj.This, SampleRate) <> ASIOError.ASE_OK Then
                    Throw New Exception("Global_Init_Asio" & vbCrLf & "Can't set sample rate: " & SampleRate)
                End If
            Case ASIOError.ASE_NoClock
                Global_Init_ERRORMSG = "ASIO: Sample frequency not supported"
                Exit Function
            Case ASIOError.ASE_NotPresent
                Exit Function
        End Select

        ' One info structure is reused for every query; channel and isInput are set before each
        ' call.
        Dim info As ASIOChannelInfo
        Dim inputChannel As Integer
        Dim outputChannel As Integer

        ' Channels whose info query fails are left out, so a device's position in the list can
        ' differ from its driver channel. ASIO_ChannelNumber keeps the real channel number.
        ASIOOutputs.Clear()
        For outputChannel = 0 To ASIOObj.OutputChannels - 1
            info.channel = outputChannel
            info.isInput = ASIOBoolType.ASIOFalse
            If ASIOObj.ASIOGetChannelInfo(ASIOObj.This, info) = ASIOError.ASE_OK Then
                Dim deviceID As New DeviceID
                deviceID.ASIO_ChannelNumber = info.channel
                deviceID.ASIO_Group = info.channelGroup
                deviceID.isInput = info.isInput <> 0
                deviceID.Name = info.NameStr
                deviceID.ASIO_SampleType = info.SampleType
                ' A fresh counter per channel. InitAsio creates driver buffers only for channels
                ' whose counter is above zero, so a consumer has to claim a channel through this
                ' object.
                deviceID.AsioOutputOBJ = New ASIOReferenceCounter
                ASIOOutputs.Add(deviceID)
            End If
        Next

        ' Inputs are rebuilt the same way as the outputs, each with its own input counter.
        ASIOInputs.Clear()
        For inputChannel = 0 To ASIOObj.InputChannels - 1
            info.channel = inputChannel
            info.isInput = ASIOBoolType.ASIOTrue
            If ASIOObj.ASIOGetChannelInfo(ASIOObj.This, info) = ASIOError.ASE_OK Then
                Dim deviceID As New DeviceID
                deviceID.ASIO_ChannelNumber = info.channel
                deviceID.ASIO_Group = info.channelGroup
                deviceID.isInput = info.isInput <> 0
                deviceID.Name = info.NameStr
                deviceID.ASIO_SampleType = info.SampleType
                deviceID.AsioInputOBJ = New ASIOReferenceCounter
                ASIOInputs.Add(deviceID)
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Closes whichever backend the current DriverMode names, then releases Bass. Changing
    ''' DriverMode before this call would close the other backend.
    ''' </summary>
    Shared Function Global_Free() As Boolean
        If DriverMode = AE.DriverMode_Enum.ASIO Then
            If Not ASIOObj Is Nothing Then
                ASIOObj.ASIOExit()
                ASIOObj = Nothing
            End If
        ElseIf DriverMode = DriverMode_Enum.WDM Then
            WDMObj.Global_Free()
        End If
        BassModule.BASS_SetDevice(0)
        BassModule.BASS_Free()
    End Function

    ''' <summary>
    ''' The function's own return variable is passed ByRef to the event, so whatever the last
    ''' handler writes to ReturnValue becomes the result. With no handler attached, the result is 0.
    ''' </summary>
    Private Function MessageToHost_PROC(ByVal Message As MessageToHostENUM) As Integer
        RaiseEvent evMessageToHost(Message, MessageToHost_PROC)
    End Function

    ''' <summary>
    ''' Each read increments the counter before returning it, so the first read gives 100001 and the
    ''' next gives 100002.
    ''' </summary>
    Public Shared ReadOnly Property IDCounter() As Long
        Get
            privIDCounter += 1
            Return privIDCounter
        End Get
    End Property
    Private Shared privIDCounter As Long = 100000

    ''' <summary>
    ''' Asks the driver to create double buffers for every claimed input and output channel and
    ''' wires the driver callbacks to this instance.
    ''' </summary>
    Private Function InitAsio(ByVal RunMode As EngineRunMode_ENUM, ByVal SamplePosition As Integer) As Boolean
        If ASIOObj Is Nothing Then Return False
        ' VB array bounds are inclusive, so two inputs and two outputs give five slots. Only the
        ' first count slots are filled.
        Dim bufferInfos(ASIOObj.InputChannels + ASIOObj.OutputChannels) As ASIOBufferInfo
        Dim count As Integer = 0
        ' Parallel to bufferInfos: after the create call, device i receives the buffers reported
        ' in bufferInfos(i).
        Dim devices(bufferInfos.Count) As DeviceID
        Dim err As ASIOError
        Dim i As Integer

        ' Only channels that some consumer has claimed, shown by a counter above zero, get driver
        ' buffers. Inputs come first, then outputs.
        For Each inDevice As DeviceID In ASIOInputs
            If inDevice.AsioInputOBJ.ReferenceCounter > 0 Then
                bufferInfos(count).channelNum = inDevice.ASIO_ChannelNumber
                bufferInfos(count).isInput = CInt(inDevice.isInput)
                devices(count) = inDevice
                count += 1
            End If
        Next
        For Each outDevice As DeviceID In ASIOOutputs
            If outDevice.AsioOutputOBJ.ReferenceCounter > 0 Then
                bufferInfos(count).channelNum = outDevice.ASIO_ChannelNumber
                bufferInfos(count).isInput = CInt(outDevice.isInput)
                devices(count) = outDevice
                count += 1
            End If
        Next
        ' count becomes the last filled index, so -1 means that no channel was claimed.
        count -= 1

        If count <> -1 Then
            ' bufferSwitch and bufferSwitchTimeInfo both end in the same render routine, so the
            ' driver may use either callback.
            ASIOObj.bufferSwitchTimeInfo = AddressOf bufferSwitchTimeInfo
            ASIOObj.bufferSwitch = AddressOf bufferSwitch
            ASIOObj.asioMessage = AddressOf asioMessages
            ASIOObj.sampleRateDidChange = AddressOf sampleRateChanged
            ' count + 1 is the number of filled entries. For example, one input and two claimed
            ' outputs give count 2 and a request for 3 buffers.
            err = ASIOObj.ASIOCreateBuffers(ASIOObj.This, bufferInfos, count + 1, ASIO_BufferSize)
            If err <> ASIOError.ASE_OK Then
                MsgBox("Error initializing ASIO: " & vbCrLf & err.ToString)
                Return False
            End If
            For i = 0 To count
                ' Each channel has two driver buffers, and the bufferindex (0 or 1) passed to
                ' every switch callback chooses which one to read or fill.
                devices(i).ASIO_Buffer(0) = bufferInfos(i).buffer1
                devices(i).ASIO_Buffer(1) = bufferInfos(i).buffer2
                ' The render callback converts only devices marked Initialized.
                devices(i).Initialized = True
            Next i
            Return True
        End If
        ' With no claimed channel, only Idle mode counts as success; Playback, Recording and
        ' Bounce fail here.
        If RunMode = EngineRunMode_ENUM.Idle Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Exchanging the field with its own value reads it through Interlocked. The lock lets at most
    ''' one callback in, so the value is 1 only while a render is in progress.
    ''' </summary>
    Public ReadOnly Property IsSwitchingBuffers() As Boolean
        Get
            If Threading.Interlocked.Exchange(InsideBufferSwitch, InsideBufferSwitch) = 1 Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' One driver cycle: convert inputs, render the graph, convert outputs, feed the recorder, then
    ''' advance the position. A cycle that arrives while the previous one still holds the lock is
    ''' skipped.
    ''' </summary>
    Private Function bufferSwitchTimeInfo(ByVal timeInfoAddress As IntPtr, ByVal bufferindex As Integer, ByVal processNow As Integer) As IntPtr
        Dim NewSamplePos As Long
        Dim timeInfo As ASIOTime
        Dim o As Integer

        If Not Threading.Monitor.TryEnter(bufferSwitch_Lock) Then Exit Function
        Threading.Interlocked.Increment(InsideBufferSwitch)
        ' Low-latency GC mode applies during the render; the Finally block sets it back to
        ' Interactive.
        Runtime.GCSettings.LatencyMode = Runtime.GCLatencyMode.LowLatency
        Try

            ' The time info is copied only when the driver supplies an address. bufferSwitch
            ' passes a zero address, which skips the copy.
            If timeInfoAddress <> IntPtr.Zero Then
                timeInfo.timeCode.Init()
                timeInfo = CType(Runtime.InteropServices.Marshal.PtrToStructure(timeInfoAddress, GetType(ASIOTime)), ASIOTime)
            End If

            ' Captured samples are converted into each input device's float buffer before
            ' rendering, so the input channels read this cycle's capture. Only 16-, 24- and 32-bit
            ' little-endian integer formats are handled; any other format throws.
            If DriverMode = DriverMode_Enum.ASIO Then
                For Each inDevice As DeviceID In ASIOInputs
                    If inDevice.Initialized Then
                        Select Case inDevice.ASIO_SampleType
                            Case ASIOSampleType.ASIOSTInt16LSB
                                AudioDataConversion.Convert_ASIOSTInt16LSB_to_Float(ASIO_BufferSize, inDevice.ASIO_Buffer(bufferindex), inDevice.AsioInputOBJ.Buffer)
                            Case ASIOSampleType.ASIOSTInt32LSB
                                AudioDataConversion.Convert_ASIOSTInt32LSB_to_Float(ASIO_BufferSize, inDevice.ASIO_Buffer(bufferindex), inDevice.AsioInputOBJ.Buffer)
                            Case ASIOSampleType.ASIOSTInt24LSB
                                AudioDataConversion.Convert_ASIOSTInt24LSB_to_Float(ASIO_BufferSize, inDevice.ASIO_Buffer(bufferindex), inDevice.AsioInputOBJ.Buffer)
                            Case Else
                                Throw New Exception("Format not supported (input): " & inDevice.ASIO_SampleType.ToString)
                        End Select
                    End If
                Next
            End If

            ' The shared beat position is taken at the start of this buffer, before the buffer is
            ' rendered.
            wCurBeatPos = Me.MidiClock.GetBeatN_From_Sample(CurSamplePos, PrevTempoMapI)
            ' Returns the start of the next buffer. This differs from CurSamplePos +
            ' ASIO_BufferSize when the loop wrapped inside this buffer.
            NewSamplePos = GenerateOutputData(CurSamplePos)

            ' Each output channel holds up to two device entries. Device o is given offset o *
            ' ASIO_BufferSize into the channel's float buffer, so with 1024 samples device 1 reads
            ' from sample 1024 onward.
            For Each outChn As OutputChannel In OutputChannels
                For o = 0 To 1
                    If outChn.DeviceIDs(o) IsNot Nothing AndAlso outChn.DeviceIDs(o).Initialized Then
                        Select Case outChn.DeviceIDs(o).ASIO_SampleType
                            Case ASIOSampleType.ASIOSTInt16LSB
                                AudioDataConversion.Convert_Float_to_ASIOSTInt16LSB(ASIO_BufferSize, outChn.Buffer, outChn.DeviceIDs(o).ASIO_Buffer(bufferindex), o * ASIO_BufferSize)
                            Case ASIOSampleType.ASIOSTInt32LSB
                                AudioDataConversion.Convert_Float_to_ASIOSTInt32LSB(ASIO_BufferSize, outChn.Buffer, outChn.DeviceIDs(o).ASIO_Buffer(bufferindex), o * ASIO_BufferSize)
                            Case ASIOSampleType.ASIOSTInt24LSB
                                AudioDataConversion.Convert_Float_to_ASIOSTInt24LSB(ASIO_BufferSize, outChn.Buffer, outChn.DeviceIDs(o).ASIO_Buffer(bufferindex), o * ASIO_BufferSize)
                            Case Else
                                Throw New Exception("Format not supported (output): " & outChn.DeviceIDs(o).ASIO_SampleType.ToString)
                        End Select
                    End If
                Next o
            Next

            ' Drivers that support the output-ready call are told that this cycle's buffers are
            ' filled.
            If ASIOObj IsNot Nothing AndAlso ASIOObj.OutputReadySupport Then
                ASIOObj.ASIOOutputReady(ASIOObj.This)
            End If

            ' Only Playback and Recording feed the file writers. They receive the start position
            ' of the buffer just rendered.
            If RunMode < EngineRunMode_ENUM.Idle Then
                For Each writer As FileWriter In RecorderOBJ.FileWriters
                    writer.RequestData(CurSamplePos, ASIO_BufferSize)
                Next
            End If

            ' The position advances only after the writers have run, so they use the same position
            ' as the render.
            CurSamplePos = NewSamplePos
        Finally
            ' Restored even when a cycle throws, so the lock is not left held and later cycles are
            ' not skipped.
            Runtime.GCSettings.LatencyMode = Runtime.GCLatencyMode.Interactive
            Threading.Monitor.Exit(bufferSwitch_Lock)
            Threading.Interlocked.Decrement(InsideBufferSwitch)
        End Try
    End Function

    ''' <summary>
    ''' Driver callback without time info. It forwards a zero address so the shared render path
    ''' skips the copy.
    ''' </summary>
    Public Sub bufferSwitch(ByVal bufferindex As Integer, ByVal processNow As Integer)
        Dim timeInfoAddress As IntPtr
        bufferSwitchTimeInfo(timeInfoAddress, bufferindex, processNow)
    End Sub

    ''' <summary>
    ''' Driver notice of a rate change; no action is taken.
    ''' </summary>
    Private Sub sampleRateChanged(ByVal sRate As Double)
    End Sub

    ''' <summary>
    ''' Answers the driver's queries. Reset, resync and latency notices are acknowledged with 1 but
    ''' trigger no action, the engine version is reported as 2, and unknown selectors return 0.
    ''' </summary>
    Private Function asioMessages(ByVal selector As ASIOMessageSelector, ByVal value As Integer, ByVal message As IntPtr, ByRef opt As Double) As Integer
        Dim ret As Integer = 0
        Select Case selector
            Case ASIOMessageSelector.kAsioSelectorSupported
                If value = ASIOMessageSelector.kAsioResetRequest Or value = ASIOMessageSelector.kAsioEngineVersion Or value = ASIOMessageSelector.kAsioResyncRequest Or value = ASIOMessageSelector.kAsioLatenciesChanged Or value = ASIOMessageSelector.kAsioSupportsTimeInfo Then
                    ret = 1
                End If
            Case ASIOMessageSelector.kAsioResetRequest
                ret = 1
            Case ASIOMessageSelector.kAsioResyncRequest
                ret = 1
            Case ASIOMessageSelector.kAsioLatenciesChanged
                ret = 1
            Case ASIOMessageSelector.kAsioEngineVersion
                ret = 2
            Case ASIOMessageSelector.kAsioSupportsTimeInfo
                ret = 0
            Case ASIOMessageSelector.kAsioSupportsTimeCode
                ret = 0
        End Select
        Return ret
    End Function

    ''' <summary>
    ''' Renders one buffer through every stage and returns where the next buffer starts, splitting
    ''' the request in two when the loop end falls inside the buffer.
    ''' </summary>
    Private Function GenerateOutputData(ByVal SamplePos As Long) As Long
        Dim Requested_Samples As Integer = ASIO_BufferSize
        Dim Requested_Samples2 As Integer = 0
        Dim SamplePos2 As Long = 0
        Dim DoLoop As Boolean
        ' Without a loop, the next buffer simply starts one buffer further on.
        Dim NewSamplePos As Long = SamplePos + Requested_Samples
        ' Beat positions at both ends of the buffer decide whether the loop end falls inside it.
        Dim CurBeatN As Double = Me.MidiClock.GetBeatN_From_Sample(SamplePos, MidiClock_TempoMapI)
        Dim NextBeatN As Double = Me.MidiClock.GetBeatN_From_Sample(SamplePos + ASIO_BufferSize, MidiClock_TempoMapI)

        'Check Loop case
        If LoopInfo.Enabled AndAlso NextBeatN > LoopInfo.EndBeatN Then
            ' Part one runs up to the loop end and part two starts at the loop start. For example,
            ' with 1024-sample buffers, SamplePos 10000 and the loop end at sample 10300, part one
            ' is 300 samples and part two is 724 samples from the loop start.
            Requested_Samples = Me.MidiClock.GetSample_From_BeatN(LoopInfo.EndBeatN, MidiClock_TempoMapI) - SamplePos
            Requested_Samples2 = ASIO_BufferSize - Requested_Samples
            SamplePos2 = Me.MidiClock.GetSample_From_BeatN(LoopInfo.StartBeatN, MidiClock_TempoMapI)
            DoLoop = True
        End If

        ' The stages run in signal-flow order, and each finishes before the next starts. Only the
        ' MIDI and input dispatchers receive part two; the later stages get the first start
        ' position and the part-one count.
        RequestData_MidiChannels(SamplePos, Requested_Samples, SamplePos2, Requested_Samples2)
        RequestData_VSTInstruments(SamplePos, Requested_Samples)
        RequestData_InputChannels(SamplePos, Requested_Samples, SamplePos2, Requested_Samples2)
        RequestData_SubGroups(SamplePos, Requested_Samples)
        RequestData_Auxiliars(SamplePos, Requested_Samples)
        RequestData_MasterChannels(SamplePos, Requested_Samples)
        RequestData_OutputChannels(SamplePos, Requested_Samples)

        If DoLoop Then
            ' Requested_Samples2 is zero when the loop end lands exactly on the buffer end. The
            ' dispatchers then set no loop flags, and the next buffer starts at the loop start
            ' plus zero.
            If Requested_Samples2 <> 0 Then
                'Remove the ReturnPreviousBuffer flag after this loop back call
                For inputChannel As Integer = 0 To InputChannels.Count - 1
                    InputChannels(inputChannel).FLAG_RequestData_ReturnPreviousBuffer = False
                    InputChannels(inputChannel).LoopCallMode = False
                Next inputChannel
                For MidiChn As Integer = 0 To MidiChannels.Count - 1
                    MidiChannels(MidiChn).FLAG_RequestData_ReturnPreviousBuffer = False
                    MidiChannels(MidiChn).LoopCallMode = False
                Next MidiChn
            End If
            NewSamplePos = SamplePos2 + Requested_Samples2
        End If

        ' Releases this cycle's async results instead of keeping them until the next cycle.
        Array.Clear(AsyncProcs, 0, AsyncProcs.Count)
        Return NewSamplePos
    End Function

    ''' <summary>
    ''' MIDI channels are always processed one after another on the calling thread, whatever
    ''' ASYNCMode says.
    ''' </summary>
    Private Sub RequestData_MidiChannels(ByVal SamplePos As Long, ByVal RequestedSamples As Integer, ByVal SamplePos2 As Long, ByVal RequestedSamples2 As Integer)
        Dim LoopBegin As Boolean

        Dim MaxIndex As Integer = MidiChannels.Count - 1
        If MaxIndex = -1 Then Exit Sub

        Dim t As Integer
        ' LoopCallMode is set before either pass, so each channel knows that this cycle is split.
        If RequestedSamples2 <> 0 Then 'Loop case
            For t = 0 To MaxIndex
                MidiChannels(t).LoopCallMode = True
            Next t
        End If

        Dim i As Integer
        ' Runs at most twice: the first pass covers up to the loop end and the second covers the
        ' part after the wrap. Without a loop it exits after one pass.
        While True
            'Not looping (most common case) or first buffer cycle (getting data until the end of the loop)
            For i = 0 To MaxIndex
                MidiChannels(i).RequestData(SamplePos, RequestedSamples)
            Next i

            If RequestedSamples2 = 0 Then Exit Sub 'No loop
            If LoopBegin Then Exit While 'outside the loop (loop overhead) already done
            RequestedSamples = RequestedSamples2
            SamplePos = SamplePos2
            LoopBegin = True
        End While

        ' The flag stays set while the later stages of this cycle read from these channels.
        ' GenerateOutputData clears it at the end of the cycle.
        For t1 As Integer = 0 To MaxIndex
            MidiChannels(t1).FLAG_RequestData_ReturnPreviousBuffer = True
        Next t1

    End Sub

    ''' <summary>
    ''' Outputs are the last stage and read what the earlier stages have mixed.
    ''' </summary>
    Private Sub RequestData_OutputChannels(ByVal SamplePos As Long, ByVal RequestedSamples As Integer)
        Dim n As Integer
        Dim MaxOutputIndex As Integer = OutputChannels.Count - 1
        If MaxOutputIndex = -1 Then Exit Sub

        ' Grows only when a stage has more channels than slots. For example, 150 outputs against
        ' the initial 101 slots give 250 slots.
        If AsyncProcs.GetUpperBound(0) < MaxOutputIndex Then
            ReDim AsyncProcs(MaxOutputIndex + 100)
        End If
        ' Always true here because an empty list has already exited. The resize gives WaitAll
        ' exactly one filled handle per channel.
        If MaxOutputIndex > -1 Then ReDim AsyncProcsWaitHandle(MaxOutputIndex)

        For n = 0 To MaxOutputIndex
            If ASYNCMode Then
                ' Each channel renders on a pool thread. The stage then blocks in WaitAll, so the
                ' driver thread waits for the slowest channel.
                AsyncProcs(n) = RequestOutputData.BeginInvoke(SamplePos, RequestedSamples, OutputChannels(n), Nothing, Nothing)
                AsyncProcsWaitHandle(n) = AsyncProcs(n).AsyncWaitHandle
            Else
                PROC_RequestOutputData(SamplePos, RequestedSamples, OutputChannels(n))
            End If
        Next n
        If ASYNCMode Then
            Threading.WaitHandle.WaitAll(AsyncProcsWaitHandle)
        End If
    End Sub
    ''' <summary>
    ''' Same dispatch pattern as the output stage, applied to subgroup channels. They run after the
    ''' sources and before the auxiliaries.
    ''' </summary>
    Private Sub RequestData_SubGroups(ByVal SamplePos As Long, ByVal RequestedSamples As Integer)
        Dim n As Integer
        Dim MaxIndex As Integer = SubGroupsChannels.Count - 1
        If MaxIndex = -1 Then Exit Sub

        If AsyncProcs.GetUpperBound(0) < MaxIndex Then
            ReDim AsyncProcs(MaxIndex + 100)
        End If
        If MaxIndex > -1 Then ReDim AsyncProcsWaitHandle(MaxIndex)

        For n = 0 To MaxIndex
            If ASYNCMode Then
                AsyncProcs(n) = RequestSubGroupData.BeginInvoke(SamplePos, RequestedSamples, SubGroupsChannels(n), Nothing, Nothing)
                AsyncProcsWaitHandle(n) = AsyncProcs(n).AsyncWaitHandle
            Else
                PROC_RequestSubGroupData(SamplePos, RequestedSamples, SubGroupsChannels(n))
            End If
        Next n
        If ASYNCMode Then
            Threading.WaitHandle.WaitAll(AsyncProcsWaitHandle)
        End If
    End Sub
    ''' <summary>
    ''' Same dispatch pattern, applied to the master channels after the auxiliaries and before the
    ''' outputs.
    ''' </summary>
    Private Sub RequestData_MasterChannels(ByVal SamplePos As Long, ByVal RequestedSamples As Integer)
        Dim n As Integer
        Dim MaxIndex As Integer = MainChannels.Count - 1
        If MaxIndex = -1 Then Exit Sub

        If AsyncProcs.GetUpperBound(0) < MaxIndex Then
            ReDim AsyncProcs(MaxIndex + 100)
        End If
        If MaxIndex > -1 Then ReDim AsyncProcsWaitHandle(MaxIndex)

        For n = 0 To MaxIndex
            If ASYNCMode Then
                AsyncProcs(n) = RequestMasterData.BeginInvoke(SamplePos, RequestedSamples, MainChannels(n), Nothing, Nothing)
                AsyncProcsWaitHandle(n) = AsyncProcs(n).AsyncWaitHandle
            Else
                PROC_RequestMasterData(SamplePos, RequestedSamples, MainChannels(n))
            End If
        Next n
        If ASYNCMode Then
            Threading.WaitHandle.WaitAll(AsyncProcsWaitHandle)
        End If
    End Sub
    ''' <summary>
    ''' Same dispatch pattern, applied to the auxiliary channels between subgroups and masters.
    ''' </summary>
    Private Sub RequestData_Auxiliars(ByVal SamplePos As Long, ByVal RequestedSamples As Integer)
        Dim n As Integer
        Dim MaxIndex As Integer = AuxiliarChannels.Count - 1
        If MaxIndex = -1 Then Exit Sub

        If AsyncProcs.GetUpperBound(0) < MaxIndex Then
            ReDim AsyncProcs(MaxIndex + 100)
        End If
        If MaxIndex > -1 Then ReDim AsyncProcsWaitHandle(MaxIndex)

        For n = 0 To MaxIndex
            If ASYNCMode Then
                AsyncProcs(n) = RequestAuxData.BeginInvoke(SamplePos, RequestedSamples, AuxiliarChannels(n), Nothing, Nothing)
                AsyncProcsWaitHandle(n) = AsyncProcs(n).AsyncWaitHandle
            Else
                PROC_RequestAuxData(SamplePos, RequestedSamples, AuxiliarChannels(n))
            End If
        Next n
        If ASYNCMode Then
            Threading.WaitHandle.WaitAll(AsyncProcsWaitHandle)
        End If
    End Sub
    ''' <summary>
    ''' Instruments run right after the MIDI channels, and MIDI channels can be among an
    ''' instrument's MidiInputs.
    ''' </summary>
    Private Sub RequestData_VSTInstruments(ByVal SamplePos As Long, ByVal RequestedSamples As Integer)
        Dim n As Integer
        Dim MaxIndex As Integer = VSTInstruments.Count - 1
        If MaxIndex = -1 Then Exit Sub

        If AsyncProcs.GetUpperBound(0) < MaxIndex Then
            ReDim AsyncProcs(MaxIndex + 100)
        End If
        If MaxIndex > -1 Then ReDim AsyncProcsWaitHandle(MaxIndex)

        For n = 0 To MaxIndex
            If ASYNCMode Then
                AsyncProcs(n) = RequestVstInstrumentData.BeginInvoke(SamplePos, RequestedSamples, VSTInstruments(n), Nothing, Nothing)
                AsyncProcsWaitHandle(n) = AsyncProcs(n).AsyncWaitHandle
            Else
                PROC_RequestVSTInstrumentData(SamplePos, RequestedSamples, VSTInstruments(n))
            End If
        Next n
        If ASYNCMode Then
            Threading.WaitHandle.WaitAll(AsyncProcsWaitHandle)
        End If
    End Sub

    ''' <summary>
    ''' Works like the MIDI dispatcher, but each pass uses the async pattern and waits in WaitAll.
    ''' The second range is not requested until every channel has finished the first.
    ''' </summary>
    Private Sub RequestData_InputChannels(ByVal SamplePos As Long, ByVal RequestedSamples As Integer, ByVal SamplePos2 As Long, ByVal RequestedSamples2 As Integer)
        Dim LoopBegin As Boolean
        Dim n As Integer

        Dim MaxInputIndex As Integer = InputChannels.Count - 1
        If MaxInputIndex = -1 Then Exit Sub

        Dim t As Integer
        If RequestedSamples2 <> 0 Then 'Loop case
            For t = 0 To MaxInputIndex
                InputChannels(t).LoopCallMode = True
            Next t
        End If

        While True
            'Not looping (most common case) or first buffer cycle (getting data until the end of the loop)
            If AsyncProcs.GetUpperBound(0) < MaxInputIndex Then
                ReDim AsyncProcs(MaxInputIndex + 100)
            End If
            If MaxInputIndex > -1 Then ReDim AsyncProcsWaitHandle(MaxInputIndex)

            For n = 0 To MaxInputIndex
                If ASYNCMode Then
                    AsyncProcs(n) = RequestInputData.BeginInvoke(SamplePos, RequestedSamples, InputChannels(n), Nothing, Nothing)
                    AsyncProcsWaitHandle(n) = AsyncProcs(n).AsyncWaitHandle
                Else
                    PROC_RequestData(SamplePos, RequestedSamples, InputChannels(n))
                End If
            Next n
            If ASYNCMode Then
                Threading.WaitHandle.WaitAll(AsyncProcsWaitHandle)
            End If

            If RequestedSamples2 = 0 Then Exit Sub 'No loop
            If LoopBegin Then Exit While 'outside the loop (loop overhead) already done
            RequestedSamples = RequestedSamples2
            SamplePos = SamplePos2
            LoopBegin = True
        End While

        ' Stays set for the rest of this cycle and is cleared at the end of GenerateOutputData.
        For t1 As Integer = 0 To MaxInputIndex
            InputChannels(t1).FLAG_RequestData_ReturnPreviousBuffer = True
        Next t1

    End Sub

    ''' <summary>
    ''' In async mode this raises a pool thread's priority; in synchronous mode it raises the driver
    ''' thread's own priority.
    ''' </summary>
    Private Sub PROC_RequestData(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal AudioChannel As AudioChannel)
        Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.Highest
        AudioChannel.RequestData(SampleNumber, RequestedSamples)
    End Sub
    Private Sub PROC_RequestOutputData(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal OutputChannel As OutputChannel)
        Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.Highest
        OutputChannel.RequestData(SampleNumber, RequestedSamples)
    End Sub
    Private Sub PROC_RequestSubGroupData(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal SubGroupChannel As AudioChannel)
        Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.Highest
        SubGroupChannel.RequestData(SampleNumber, RequestedSamples)
    End Sub
    Private Sub PROC_RequestAuxData(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal AuxChannel As AudioChannel)
        Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.Highest
        AuxChannel.RequestData(SampleNumber, RequestedSamples)
    End Sub
    Private Sub PROC_RequestMasterData(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal MasterChannel As AudioChannel)
        Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.Highest
        MasterChannel.RequestData(SampleNumber, RequestedSamples)
    End Sub
    ''' <summary>
    ''' The instrument gets its MIDI events for the range before it renders the same range.
    ''' </summary>
    Private Sub PROC_RequestVSTInstrumentData(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal vst As VSTFx)
        Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.Highest
        vst.ProcessMidiEvents(SampleNumber, RequestedSamples, True)
        vst.RequestData(SampleNumber, RequestedSamples)
    End Sub

#Region "Classes"
    ''' <summary>
    ''' The channel graph: Init, Start, Stop and Free walk these lists, and the render dispatches
    ''' each list as one stage.
    ''' </summary>
    Public OutputChannels As New List(Of OutputChannel)
    Public InputChannels As New List(Of AudioChannel)
    Public AuxiliarChannels As New List(Of AudioChannel)
    Public SubGroupsChannels As New List(Of AudioChannel)
    Public MainChannels As New List(Of AudioChannel)
#End Region

#Region "VST instruments channels"
    Public MidiChannels As New List(Of MidiChannel)
    Public VSTInstruments As New List(Of VSTFx)
#End Region

#Region "other components"
    ''' <summary>
    ''' In Playback and Recording, its file writers receive each rendered buffer.
    ''' </summary>
    Public RecorderOBJ As Recorder
#End Region

    Public ErrorString As String

    ''' <summary>
    ''' Start sample of the next buffer. The callback advances it, and Stop resets it to 0.
    ''' </summary>
    Private CurSamplePos As Long
    ''' <summary>
    ''' Shared so that PlaybackBeatPos can be read without an engine instance. Init resets it and
    ''' each callback updates it.
    ''' </summary>
    Public Shared wCurBeatPos As Double
    Public LoopDelegates As New List(Of Delegate_LoopMessage)

#Region "Tempo state variables"

    Private wInitialized As Boolean
    Public ReadOnly Property Initialized() As Boolean
        Get
            Initialized = wInitialized
        End Get
    End Property

    Private RunMode As EngineRunMode_ENUM = EngineRunMode_ENUM.Idle 'To know what to do when bufferswitch is called
    Public ReadOnly Property CurrentRunMode() As EngineRunMode_ENUM
        Get
            Return RunMode
        End Get
    End Property
    ''' <summary>
    ''' Snapshots of input-channel Enabled states. Save pushes and Restore pops, so the calls can
    ''' nest.
    ''' </summary>
    Private ChannelStatusStack As New Stack

    Public ReadOnly Property PlaybackSamplePos() As Long
        Get
            PlaybackSamplePos = CurSamplePos
        End Get
    End Property
    Public Shared ReadOnly Property PlaybackMidiClock() As MidiClock
        Get
            Return wPlaybackMidiClock
        End Get
    End Property
    Public Shared ReadOnly Property PlaybackBeatPos() As Double
        Get
            PlaybackBeatPos = wCurBeatPos
        End Get
    End Property
    ''' <summary>
    ''' This engine's tempo clock; Start publishes it as the shared PlaybackMidiClock.
    ''' </summary>
    Public MidiClock As New MidiClock(New Object)
    Private Shared wPlaybackMidiClock As MidiClock

    Public LoopInfo As New LoopClass
    Public ReadOnly Property IsRunning() As Boolean
        Get
            IsRunning = wIsRunning
        End Get
    End Property
    Private wIsRunning As Boolean

    ''' <summary>
    ''' Swaps Playback and Recording and leaves Idle, Bounce and FastBounce unchanged. The result
    ''' depends only on the current mode.
    ''' </summary>
    Public Sub ChangeMode(ByVal NewMode As EngineRunMode_ENUM)
        If RunMode = EngineRunMode_ENUM.Playback Then
            RunMode = EngineRunMode_ENUM.Recording
        ElseIf RunMode = EngineRunMode_ENUM.Recording Then
            RunMode = EngineRunMode_ENUM.Playback
        End If
    End Sub

    Public ReadOnly Property WDM_Latency_MS() As Integer
        Get
            WDM_Latency_MS = WDMObj.LatencyMS
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Opens the driver's own settings panel when an ASIO driver is loaded; otherwise it does
    ''' nothing.
    ''' </summary>
    Sub ASIOControlPanel()
        If Not ASIOObj Is Nothing Then
            ASIOObj.ASIOControlPanel(ASIOObj.This)
        End If
    End Sub

    ''' <summary>
    ''' One WDM backend shared by every engine; Init points it at the engine being initialized.
    ''' </summary>
    Private Shared WDMObj As New AE_WDM
    Public FastBounceObj As New AE_FastBounce
    ''' <summary>
    ''' Prepares every channel and instrument at the start position and opens the driver or the
    ''' fast-bounce backend. It must run before Start.
    ''' </summary>
    Public Function Init(ByVal RunMode As EngineRunMode_ENUM, ByVal SamplePosition As Long) As Boolean
        ' Exit Function returns False when Global_Init has not succeeded. It also returns False,
        ' after setting ErrorString, when the engine is already initialized.
        If Not Global_Initialized Then Exit Function
        If wInitialized Then ErrorString = "AE already initialized" : Exit Function
        wCurBeatPos = 0
        Me.RunMode = RunMode
        Me.MidiClock.SampleRate = SampleRate
        Me.MidiClock.Init(SamplePosition)
        ' The tempo-map index for the start position becomes the index used by GenerateOutputData.
        MidiClock_TempoMapI = Me.MidiClock.SetPosition(SamplePosition, 0, -1)
        CurSamplePos = SamplePosition

        ' Audio-event sources feeding input channels are bypassed in Idle mode and enabled in
        ' every other mode.
        For Each inputChn As AudioChannel In InputChannels
            inputChn.InitializeInputs = True
            For Each inp As DataFlow_ParentClass In inputChn.Inputs
                If TypeOf (inp) Is AudioEventsData Then
                    If RunMode = EngineRunMode_ENUM.Idle Then CType(inp, AudioEventsData).Bypass = True Else CType(inp, AudioEventsData).Bypass = False
                End If
            Next
            ' Initialization stops at the first channel that fails and copies that channel's
            ' ErrorString. Channels initialized before it stay initialized.
            If Not inputChn.Init(SamplePosition, ASIO_BufferSize, SampleRate, True) Then ErrorString = inputChn.ErrorString : Return False
        Next
        For Each SubGroupChn As AudioChannel In SubGroupsChannels
            SubGroupChn.InitializeInputs = False    'Dont connect to AudioEvents
            If Not SubGroupChn.Init(SamplePosition, ASIO_BufferSize, SampleRate, False) Then ErrorString = SubGroupChn.ErrorString : Return False
        Next
        For Each AuxChn As AudioChannel In AuxiliarChannels
            AuxChn.InitializeInputs = True
            If Not AuxChn.Init(SamplePosition, ASIO_BufferSize, SampleRate, False) Then ErrorString = AuxChn.ErrorString : Return False
        Next
        For Each Out As OutputChannel In OutputChannels
            Out.InitializeInputs = True
            If Not Out.Init(SamplePosition, ASIO_BufferSize, SampleRate, False) Then ErrorString = Out.ErrorString : Return False
        Next
        For Each MidiChn As MidiChannel In MidiChannels
            MidiChn.Init(SamplePosition, ASIO_BufferSize, SampleRate)
        Next
        For Each vst As VSTFx In VSTInstruments
            vst.Init(SamplePosition, ASIO_BufferSize, SampleRate, False)
        Next

        ' Every mode below FastBounce opens the configured driver; FastBounce renders through
        ' FastBounceObj instead.
        If RunMode < EngineRunMode_ENUM.FastBounce Then
            If DriverMode = DriverMode_Enum.ASIO Then
                If Not InitAsio(RunMode, SamplePosition) Then Return False
            Else
                WDMObj.AudioEngine = Me
                If Not WDMObj.Init(RunMode, SamplePosition) Then Return False
            End If
        Else
            FastBounceObj.AudioEngine = Me
            If Not FastBounceObj.Init(0) Then ErrorString = FastBounceObj.ErrorStr : Return False
        End If
        wInitialized = True
        Return True
    End Function

    ''' <summary>
    ''' Starts the outputs and instruments, then the driver or bounce backend. It returns False with
    ''' ErrorString set at the first failure.
    ''' </summary>
    Public Function Start() As Boolean
        If Not Global_Initialized Then Exit Function
        ErrorString = ""
        If wInitialized Then
            wPlaybackMidiClock = Me.MidiClock
            ' A collection, a finalizer pass and a second collection run before the driver starts,
            ' so garbage left from setup is less likely to be collected while buffers render.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()

            Dim ChannelsCount As Integer
            ' Every output channel must start, and an empty output list is an error.
            For Each Out As OutputChannel In OutputChannels
                If Not Out.Start Then ErrorString = "Output Channel: " & Out.ErrorString : Return False
                ChannelsCount += 1
            Next
            If ChannelsCount = 0 Then ErrorString = "No output channels" : Return False

            For Each vst As VSTFx In VSTInstruments
                ' In Idle mode, the MIDI channels feeding each instrument are switched into idle
                ' mode; in other modes they are switched out.
                Dim NoInputEnabled As Boolean = RunMode = EngineRunMode_ENUM.Idle
                For Each o As Object In vst.MidiInputs
                    If TypeOf (o) Is MidiChannel Then CType(o, MidiChannel).IdleMode = NoInputEnabled
                Next
                If Not vst.Start Then ErrorString = "VST Instrument: " & vst.DisplayName & vst.ErrorString : Return False
            Next
            If RunMode < EngineRunMode_ENUM.FastBounce Then
                If DriverMode = DriverMode_Enum.ASIO Then
                    If ASIOObj.start(ASIOObj.This) <> ASIOError.ASE_OK Then ErrorString = "ASIOStart: " & ASIOObj.ErrorMessage : Return False
                ElseIf DriverMode = DriverMode_Enum.WDM Then
                    If Not WDMObj.Start Then ErrorString = "WDM Start" : Return False
                End If
            Else
                FastBounceObj.Start()
            End If
            wIsRunning = True
            Return True
        End If
    End Function

    ''' <summary>
    ''' Stops the driver or bounce backend first, then the outputs, MIDI channels and instruments.
    ''' It does nothing when the engine is not running.
    ''' </summary>
    Public Sub [Stop]()
        If wIsRunning Then
            wIsRunning = False
            If RunMode < EngineRunMode_ENUM.FastBounce Then
                If DriverMode = DriverMode_Enum.ASIO Then
                    ASIOObj.stop(ASIOObj.This)
                ElseIf DriverMode = DriverMode_Enum.WDM Then
                    WDMObj.Stop()
                End If
            Else
                FastBounceObj.Stop()
            End If
            For Each Out As OutputChannel In OutputChannels
                Out.Stop()
            Next
            For Each obj1 As MidiChannel In MidiChannels
                obj1.Free()
                obj1.DispatchSpecialEvent = MidiEvent.MidiChannel_SpecialEvent.AllNotesOff   'Will first stop all sounds still playing
            Next obj1
            For Each vst As VSTFx In VSTInstruments
                vst.Stop()
            Next
            ' The position goes back to 0, so a later Start without a new Init begins at sample 0.
            CurSamplePos = 0
        End If
    End Sub
    ''' <summary>
    ''' Releases what Init set up. TemporaryRelease is passed to the output channels and keeps the
    ''' VST instruments loaded; FreeRecorder False keeps the recorder.
    ''' </summary>
    Public Sub Free(Optional ByVal TemporaryRelease As Boolean = False, Optional ByVal FreeRecorder As Boolean = True)
        If wInitialized Then
            If IsRunning Then Me.Stop()
            If FreeRecorder And Not RecorderOBJ Is Nothing Then
                RecorderOBJ.Stop()
                RecorderOBJ.Free()
                RecorderOBJ = Nothing
            End If
            If RunMode < EngineRunMode_ENUM.FastBounce Then
                If DriverMode = DriverMode_Enum.ASIO Then
                    Try
                        ASIOObj.ASIODisposeBuffers(ASIOObj.This)
                    Catch ex As Exception
                        'Already disposed, ignore
                    End Try
                ElseIf DriverMode = DriverMode_Enum.WDM Then
                    WDMObj.Free()
                End If
            Else
                FastBounceObj.Free()
            End If
            ' Clearing Initialized on the device entries stops the callback's conversion loops
            ' from touching disposed driver buffers.
            For Each InpDevice As DeviceID In ASIOInputs
                InpDevice.Initialized = False
            Next
            For Each Out As OutputChannel In OutputChannels
                Out.Free(TemporaryRelease)
            Next
            For Each chn As MidiChannel In MidiChannels
                chn.Free()
            Next chn
            ' Instruments are freed only on a full release.
            If Not TemporaryRelease Then
                For Each vst As VSTFx In VSTInstruments
                    vst.Free(TemporaryRelease)
                Next
            End If

            For Each OutDevice As DeviceID In ASIOOutputs
                OutDevice.Initialized = False
            Next
            wInitialized = False
        End If
    End Sub

    ''' <summary>
    ''' Initializes Bass at the fixed debug rate with no device list or driver setup. A nonzero
    ''' BASS_Init result converts to True.
    ''' </summary>
    Shared Function DEBUG_BassInit(ByVal hWnd As Integer) As Boolean
        My.Computer.FileSystem.CurrentDirectory = DLLPath
        Return BassModule.BASS_Init(0, AE.DEBUG_SampleRate, 256, hWnd, 0)
    End Function

#Region "Util"
    ''' <summary>
    ''' Adds the channel only if no listed channel has the same ObjectID.
    ''' </summary>
    Public Sub Util_AddOutputChannel(ByVal chn As OutputChannel)
        For Each c As OutputChannel In OutputChannels
            If c.ObjectID = chn.ObjectID Then Exit Sub
        Next
        OutputChannels.Add(chn)
    End Sub

    ''' <summary>
    ''' Records each input channel's Enabled state, keyed by ObjectID.
    ''' </summary>
    Public Sub Util_SaveChannelsStatus()
        Dim lst As New List(Of AE_Util.ChannelStatusSnapshot)
        For Each chn As AudioChannel In InputChannels
            lst.Add(New AE_Util.ChannelStatusSnapshot(chn.Enabled, chn.ObjectID))
        Next chn
        ChannelStatusStack.Push(lst)
    End Sub
    ''' <summary>
    ''' Reapplies the most recent snapshot by ObjectID. Channels added after the save keep their
    ''' state, and snapshot entries with no matching channel are skipped. It must follow a matching
    ''' Util_SaveChannelsStatus because Stack.Pop throws on an empty stack.
    ''' </summary>
    Public Sub Util_RestoreChannelsStatus()
        Dim lst As List(Of AE_Util.ChannelStatusSnapshot)
        lst = ChannelStatusStack.Pop
        For Each item As AE_Util.ChannelStatusSnapshot In lst
            For Each chn As AudioChannel In InputChannels
                If chn.ObjectID = item.ChannelID Then chn.Enabled = item.Enabled : Exit For
            Next chn
        Next item
    End Sub

#End Region

End Class
