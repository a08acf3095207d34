' Mixes a set of stereo input objects into one channel buffer, then runs it through a chain of VST
' effects, trim, phase, volume and pan automation, voice removal, metering and mute. Callers plug
' inputs, effects and automation, then call Init and Start, and afterwards request data
' repeatedly; Stop and Free tear it down, and Start returns False until Init has succeeded. Each
' request flows through process_MixAndTrim, the effect chain, a copy into the pre-fader output,
' process_VolumeAndPan and the level meters. All of these work in place on the inherited Buffer,
' with the left half followed by the right half. Two 16-entry rings hold per-buffer average
' levels, one for the output and one for recorded hardware input, and WaveSnapshot keeps a growing
' level history of that input.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Threading

Public Class AudioChannel
    Inherits DataFlow_ParentClass

    ''' <summary>
    ''' Sources mixed by process_MixAndTrim in list order; every entry must be stereo and, after
    ''' Init, match this channel's data mode, sample format and sample rate.
    ''' </summary>
    Public Inputs As New List(Of DataFlow_ParentClass)
    ''' <summary>
    ''' Searched by type on each request: trim and volume go through Util.GenerateAutomation, and
    ''' the first Pan entry found drives the pan curve.
    ''' </summary>
    Public AutomationObjs As New List(Of AutomationClass)
    ''' <summary>
    ''' Effects run in list order, each one's output replacing Buffer before the next runs; their
    ''' initial delays add up in Latency.
    ''' </summary>
    Public FXList As New List(Of VSTFx)

    ''' <summary>
    ''' Linear gain factors; Volume and Trim convert to and from dB, while these hold the factor
    ''' applied to samples.
    ''' </summary>
    Private VolumeAttenuationF As Double
    Private TrimAttenuationF As Double
    ''' <summary>
    ''' Linear side factors derived by the Pan setter, used as start gains when no pan automation
    ''' exists.
    ''' </summary>
    Private PanAttenuationLeftF, PanAttenuationRightF As Double
    Private curPanValue As Double
    ''' <summary>
    ''' Automation work arrays: index 0 holds the starting gain and later indices hold per-sample
    ''' increments that the processing loops add up; PanAuto keeps the left curve in the first
    ''' RequestedSamples entries and the right curve after them.
    ''' </summary>
    Private TrimAuto() As Double
    Private PanAuto() As Double
    Private VolumeAuto() As Double
    ''' <summary>
    ''' Set only by a successful Init and cleared by Free; Start returns False while it is False.
    ''' </summary>
    Private Initialized As Boolean
    ''' <summary>
    ''' Samples per channel from Init; the meters and loop reassembly use it rather than the
    ''' per-call RequestedSamples.
    ''' </summary>
    Private wBufferSize As Integer

    Public MonitorInput As Boolean                                                  'If = True and this channel is a Hardware input, the signal will be heard on the Master channel
    ''' <summary>
    ''' In Idle mode effects are skipped and only hardware and preview inputs are requested; an Idle
    ''' channel that mixed nothing reports DataNotAvailable.
    ''' </summary>
    Public Mode As AudioChannelMode_Enum = AudioChannelMode_Enum.PlaybackOrRecording

    ''' <summary>
    ''' Factor by which each side is subtracted from the other; zero skips the step.
    ''' </summary>
    Public VoiceRemoval As Double
    Public Muted As Boolean
    ''' <summary>
    ''' While True in PlaybackOrRecording mode, only hardware and preview inputs are requested and
    ''' mixed.
    ''' </summary>
    Public RecordingMute As Boolean
    ''' <summary>
    ''' Level history of hardware inputs, filled in process_MixAndTrim only while its Enabled flag
    ''' is set.
    ''' </summary>
    Public RecordingSnapshot As New WaveSnapshot

    'Average Level (Realtime)
    Private Const AverageLengthMS = 100
    ''' <summary>
    ''' Rings of per-buffer average levels; the write index wraps by And-ing with
    ''' AverageLevel_BitMask, so they need exactly BitMask + 1 entries, which Init reallocates.
    ''' </summary>
    Private wAverageLevel_Left(15), wAverageLevel_Right(15) As Double
    Private AverageLevel_ArrayIndex As Integer                                      'IN: Current array index 
    Private AverageLevel_BitMask As Integer = 15                                    'IN - WARNING: MUST BE A POWER OF 2 MINUS 1 (used as bit mask)
    Private AverageLevel_Counter As Integer                                         '-1 if not generated yet, otherwise number of buffers processed
    Private AverageLevel_PrevL As Double = 0, AverageLevel_PrevR As Double = 0      'Returned if AverageLevel_Counter = -1

    'Average Level (REC)
    Private wRECAverageLevel_Left(15), wRECAverageLevel_Right(15) As Double
    Private RECAverageLevel_ArrayIndex As Integer                                   'IN: Current array index 
    Private RECAverageLevel_Counter As Integer                                      '-1 if not generated yet, otherwise number of buffers processed
    Private RECAverageLevel_PrevL As Double = 0, RECAverageLevel_PrevR As Double = 0 'Returned if RECAverageLevel_Counter = -1

    ''' <summary>
    ''' True while the effect chain is skipped: set by Start, cleared when any input is mixed, and
    ''' set again once a buffer with no mixed input falls below minChannelLevel on both sides.
    ''' </summary>
    Private AvoidProcessing As Boolean
    ''' <summary>
    ''' Equal to 1/256 in linear level, compared with the average level of the effect output.
    ''' </summary>
    Private Const minChannelLevel As Double = 0.00390625

    Public PhaseInvert As Boolean

    ''' <summary>
    ''' Both outputs wrap this channel; in loop call mode their buffers are split and reassembled
    ''' along with Buffer.
    ''' </summary>
    Public Out_DirectOut As New ChannelMiddleOutput(Me)
    ''' <summary>
    ''' Receives Buffer after the effects but before volume, pan, voice removal and mute.
    ''' </summary>
    Public Out_PreFader As New ChannelMiddleOutput(Me)
    Public OutputDelaySamples As Integer = 0

    ''' <summary>
    ''' Holds the first call's data during loop call mode until the second call reassembles it.
    ''' </summary>
    Private LoopCopyBuffer() As Single

    'FLAG
    Public FLAG_RequestData_ReturnPreviousBuffer As Boolean = False

    Public Enabled As Boolean = True

    ''' <summary>
    ''' Setting the mode pushes it down to every input and restarts the two-call sequence handled
    ''' near the end of RequestData_Internal.
    ''' </summary>
    Public Overrides Property LoopCallMode As Boolean
        Get
            Return wLoopCallMode
        End Get
        Set(value As Boolean)
            Dim wInput As DataFlow_ParentClass
            For Each wInput In Inputs
                wInput.LoopCallMode = value
            Next
            wLoopCallMode = value
            LoopCallCounter = 0
        End Set
    End Property

    ''' <summary>
    ''' Sum of the effects' reported initial delays; zero when FXList is empty.
    ''' </summary>
    Public ReadOnly Property Latency As Integer
        Get
            'Calculate VST FX delay
            Latency = 0
            For Each cFX In FXList
                Latency += cFX.Info.initialDelay
            Next
        End Get
    End Property


    ''' <summary>
    ''' Takes SyncLockOBJ, the lock used by the SyncLock blocks here, so outside code can hold off
    ''' automation changes and level resets; UnlockChannel must follow on the same thread, since
    ''' Monitor.Exit from another thread throws.
    ''' </summary>
    Public Sub LockChannel()
        Monitor.Enter(SyncLockOBJ)
    End Sub
    Public Sub UnlockChannel()
        Monitor.Exit(SyncLockOBJ)
    End Sub

    'Average Level Realtime
    Public ReadOnly Property REC_AverageLevel_Left As Double
        Get
            ' Returns the peak of the stored averages for recorded hardware input, scanning
            ' entries 0 through the buffer count capped at 15: a count of 3 scans entries 0 to 3,
            ' and after 20 buffers all 16 are scanned. After Clear_RecAverageLevel the counter is
            ' -1 and the last reading is returned.
            If RECAverageLevel_Counter = -1 Then
                Return RECAverageLevel_PrevL
            End If

            ' Starts at 0, unlike the output meter's 0.00001 floor; the result is kept so it is
            ' returned again while the counter is -1.
            REC_AverageLevel_Left = 0
            Dim wReadElements As Integer = RECAverageLevel_Counter
            If wReadElements > AverageLevel_BitMask Then wReadElements = AverageLevel_BitMask
            For count As Integer = 0 To wReadElements
                If wRECAverageLevel_Left(count) > REC_AverageLevel_Left Then
                    'Level will be higher than previous readings (Must increase it)
                    REC_AverageLevel_Left = wRECAverageLevel_Left(count)
                End If
            Next

            RECAverageLevel_PrevL = REC_AverageLevel_Left

        End Get
    End Property
    Public ReadOnly Property REC_AverageLevel_Right As Double
        Get
            ' Mirror of REC_AverageLevel_Left for the right side.
            If RECAverageLevel_Counter = -1 Then
                Return RECAverageLevel_PrevR
            End If

            REC_AverageLevel_Right = 0
            Dim wReadElements As Integer = RECAverageLevel_Counter
            If wReadElements > AverageLevel_BitMask Then wReadElements = AverageLevel_BitMask
            For count As Integer = 0 To wReadElements
                If wRECAverageLevel_Right(count) > REC_AverageLevel_Right Then
                    'Level will be higher than previous readings (Must increase it)
                    REC_AverageLevel_Right = wRECAverageLevel_Right(count)
                End If
            Next

            RECAverageLevel_PrevR = REC_AverageLevel_Right

        End Get
    End Property
    ''' <summary>
    ''' Marks the meter as unread, so the getters return the previous value until the next processed
    ''' buffer moves the counter to 0; writing restarts at entry 0.
    ''' </summary>
    Public Sub Clear_AverageLevel()
        SyncLock SyncLockOBJ
            AverageLevel_Counter = -1
            AverageLevel_ArrayIndex = 0
        End SyncLock
    End Sub
    ''' <summary>
    ''' Same reset for the recording meter, which process_MixAndTrim advances only when a hardware
    ''' input delivers data.
    ''' </summary>
    Public Sub Clear_RecAverageLevel()
        SyncLock SyncLockOBJ
            RECAverageLevel_Counter = -1
            RECAverageLevel_ArrayIndex = 0
        End SyncLock
    End Sub
    ''' <summary>
    ''' Peak of up to the last 16 per-buffer averages of the processed output, floored at 0.00001 so
    ''' a silent channel never reads exactly zero.
    ''' </summary>
    Public ReadOnly Property AverageLevel_Left As Double
        Get
            If AverageLevel_Counter = -1 Then
                Return AverageLevel_PrevL
            End If

            Dim wMaxLevel As Double

            Dim wReadElements As Integer = AverageLevel_Counter
            If wReadElements > AverageLevel_BitMask Then wReadElements = AverageLevel_BitMask

            wMaxLevel = 0.00001
            For count As Integer = 0 To wReadElements
                If wAverageLevel_Left(count) > wMaxLevel Then
                    'Level will be higher than previous readings (Must increase it)
                    wMaxLevel = wAverageLevel_Left(count)
                End If
            Next
            AverageLevel_PrevL = wMaxLevel
            Return wMaxLevel
        End Get
    End Property
    ''' <summary>
    ''' Mirror of AverageLevel_Left for the right side.
    ''' </summary>
    Public ReadOnly Property AverageLevel_Right As Double
        Get
            If AverageLevel_Counter = -1 Then
                Return AverageLevel_PrevR
            Else
                Dim wMaxLevel As Double

                Dim wReadElements As Integer = AverageLevel_Counter
                If wReadElements > AverageLevel_BitMask Then wReadElements = AverageLevel_BitMask

                wMaxLevel = 0.00001
                For count As Integer = 0 To wReadElements
                    If wAverageLevel_Right(count) > wMaxLevel Then
                        'Level will be higher than previous readings (Must increase it)
                        wMaxLevel = wAverageLevel_Right(count)
                    End If
                Next
                AverageLevel_PrevR = wMaxLevel
                Return wMaxLevel
            End If
        End Get
    End Property

    ''' <summary>
    ''' True as soon as any input reports itself as a hardware input; an empty Inputs list gives
    ''' False.
    ''' </summary>
    Public ReadOnly Property HasLiveInput As Boolean
        Get
            For Each cInputObj In Inputs
                If cInputObj.DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.HardwareInput Then Return True
            Next
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Returns ChannelDisabled or StartNotCalled before touching any buffer. A repeated
    ''' SampleNumber, or FLAG_RequestData_ReturnPreviousBuffer, returns Valid at once, so Buffer and
    ''' both outputs keep the previous result and inputs are not asked twice for one block.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(SampleNumber As Int64, RequestedSamples As Integer) As RequestDataResult

        'Exit if Not Started
        If Enabled = False Then Return RequestDataResult.ChannelDisabled
        If Started = False Then Return RequestDataResult.StartNotCalled

        'Only 1 "Request" for sample
        If SampleNumber = LastRequestedSample Or FLAG_RequestData_ReturnPreviousBuffer = True Then Return RequestDataResult.Valid

        ' The returned count of mixed inputs decides below whether effects wake up and whether an
        ' Idle channel has anything to return.
        Dim wMergeCounter As Integer = process_MixAndTrim(SampleNumber, RequestedSamples)


        'Only DataOK if RequestData on inputs are all valid
        'NOTE:  Check for initialized condition? I don't think so because Request Refuse anyway on missing buffers
        If Mode = AudioChannelMode_Enum.PlaybackOrRecording Then

            'PROCESS ONLY IF INPUT AVAILABLE
            'Force Recalculation at START (AvoidProcessing = False) OR (DataRequestOk has a non zeroMerge Counter)
            If wMergeCounter > 0 And AvoidProcessing = True Then AvoidProcessing = False                 'New Data Arrived. Recalculate of FX
            ' Effects keep running on buffers with no mixed input, so output that outlasts its
            ' input can die away; once such a buffer measures below minChannelLevel on both sides,
            ' AvoidProcessing stops the chain until an input delivers again.
            If AvoidProcessing = False Then
                '******************************************************
                '   APPLY FX
                '******************************************************
                Dim cFX As VSTFx

                For fxCount As Integer = 0 To FXList.Count - 1
                    cFX = FXList(fxCount)
                    'Data Source
                    cFX.RequestData(SampleNumber, RequestedSamples)
                    ' Init gave every effect this channel as InputObj; copying each output back
                    ' into Buffer is what passes the processed signal to the next effect in the
                    ' list.
                    Array.Copy(cFX.Buffer, Buffer, RequestedSamples * TotalChannels)
                Next

                If wMergeCounter = 0 Then
                    Dim AVGL As Double
                    Dim AVGR As Double
                    Util.GetAVGLevel(Buffer, wBufferSize, 2, AVGL, AVGR)
                    If AVGL < minChannelLevel And AVGR < minChannelLevel Then AvoidProcessing = True
                End If
            End If

        ElseIf Mode = AudioChannelMode_Enum.Idle Then
        End If

        ' Taken after the effects and before volume, pan, voice removal and mute, which is what
        ' makes Out_PreFader pre-fader.
        Array.Copy(Buffer, Out_PreFader.Buffer, RequestedSamples * TotalChannels)

        '******************************************************
        '   APPLY - VOLUME / TRIM / PAN
        '******************************************************
        If Mode = AudioChannelMode_Enum.PlaybackOrRecording Or wMergeCounter > 0 Then process_VolumeAndPan(SampleNumber, RequestedSamples)

        'Ok Data.
        LastRequestedSample = SampleNumber

        ' An Idle channel with nothing mixed stops here, after LastRequestedSample is updated but
        ' before loop handling, metering and mute.
        If Mode = AudioChannelMode_Enum.Idle And wMergeCounter = 0 Then
            Return RequestDataResult.DataNotAvailable
        End If

        ' Loop call mode splits one buffer across two requests: the first parks the full-size
        ' arrays in the LoopCopyBuffer fields and gives each a fresh array of the same length, the
        ' second reassembles them, and any later call switches the mode off.
        If wLoopCallMode = True Then
            If LoopCallCounter = 0 Then
                LoopCallRequestedSamples = RequestedSamples

                LoopCallCounter += 1
                'Swap Buffers 
                Out_DirectOut.LoopCopyBuffer = Out_DirectOut.Buffer
                Out_PreFader.LoopCopyBuffer = Out_PreFader.Buffer
                LoopCopyBuffer = Buffer

                'Set reduced Buffers
                ReDim Out_DirectOut.Buffer(Out_DirectOut.LoopCopyBuffer.Count - 1)
                ReDim Out_PreFader.Buffer(Out_PreFader.LoopCopyBuffer.Count - 1)
                ReDim Buffer(LoopCopyBuffer.Count - 1)

            ElseIf LoopCallCounter = 1 Then
                'Organize recording in proper order
                Dim wRemainingBuffer As Integer = wBufferSize - LoopCallRequestedSamples

                ' Reassembly expects the two calls' sizes to add up to wBufferSize. With 512, a
                ' first call of 300 and a second of 212: the old right half moves from 300..599 to
                ' 512..811, the new left 0..211 fills 300..511, and the new right 212..423 lands
                ' at 812..1023. The right half must move first because the left copy overwrites
                ' its old place.
                With Out_DirectOut
                    Array.Copy(.LoopCopyBuffer, LoopCallRequestedSamples, .LoopCopyBuffer, wBufferSize, LoopCallRequestedSamples)
                    Array.Copy(.Buffer, 0, .LoopCopyBuffer, LoopCallRequestedSamples, wRemainingBuffer)
                    Array.Copy(.Buffer, RequestedSamples, .LoopCopyBuffer, wBufferSize + LoopCallRequestedSamples, RequestedSamples)
                    .Buffer = .LoopCopyBuffer
                    .LoopCopyBuffer = Nothing
                End With

                With Out_PreFader
                    Array.Copy(.LoopCopyBuffer, LoopCallRequestedSamples, .LoopCopyBuffer, wBufferSize, LoopCallRequestedSamples)
                    Array.Copy(.Buffer, 0, .LoopCopyBuffer, LoopCallRequestedSamples, wRemainingBuffer)
                    Array.Copy(.Buffer, RequestedSamples, .LoopCopyBuffer, wBufferSize + LoopCallRequestedSamples, RequestedSamples)
                    .Buffer = .LoopCopyBuffer
                    .LoopCopyBuffer = Nothing
                End With

                ' Buffer itself is reassembled the same way as the two outputs.
                Array.Copy(LoopCopyBuffer, LoopCallRequestedSamples, LoopCopyBuffer, wBufferSize, LoopCallRequestedSamples)
                Array.Copy(Buffer, 0, LoopCopyBuffer, LoopCallRequestedSamples, wRemainingBuffer)
                Array.Copy(Buffer, RequestedSamples, LoopCopyBuffer, wBufferSize + LoopCallRequestedSamples, RequestedSamples)

                Buffer = LoopCopyBuffer
                LoopCopyBuffer = Nothing

                LoopCallCounter += 1
            Else
                ' A third call only switches the mode off; LoopCallCounter is reset only by the
                ' LoopCallMode setter.
                wLoopCallMode = False
            End If
        End If


        '******************************************************
        '   APPLY - VOICE REMOVAL
        '******************************************************
        If VoiceRemoval <> 0 Then
            Dim wCount As Integer
            Dim wMaxCount As Integer = RequestedSamples - 1
            'Fix Pan
            Dim wLeft As Single
            Dim wRight As Single
            ' At VoiceRemoval 1 each side becomes the difference of the two, so content identical
            ' on both sides cancels: L = R = 0.5 gives 0 and 0. Both originals are read before
            ' either is written.
            For wCount = 0 To wMaxCount
                wLeft = Buffer(wCount)
                wRight = Buffer(wCount + RequestedSamples)
                Buffer(wCount) = CSng(wLeft - (wRight * VoiceRemoval))
                Buffer(wCount + RequestedSamples) = CSng(wRight - (wLeft * VoiceRemoval))
            Next
        End If

        'Get Average Level
        Dim wAVG_L As Double
        Dim wAVG_R As Double
        ' Measured after volume, pan and voice removal but before Mute clears the buffer, so the
        ' meter keeps moving on a muted channel.
        Util.GetAVGLevel(Buffer, wBufferSize, 2, wAVG_L, wAVG_R)
        wAverageLevel_Left(AverageLevel_ArrayIndex) = wAVG_L
        wAverageLevel_Right(AverageLevel_ArrayIndex) = wAVG_R

        ' Wraps index 15 back to 0; the counter keeps growing and the getters cap it at 15.
        AverageLevel_ArrayIndex = (AverageLevel_ArrayIndex + 1) And AverageLevel_BitMask
        AverageLevel_Counter += 1

        ' Mute clears only Buffer; Out_PreFader already holds the unmuted copy.
        If Muted Then Array.Clear(Buffer, 0, RequestedSamples * TotalChannels)

        Return RequestDataResult.Valid

    End Function

    ''' <summary>
    ''' Set in dB, stored as TrimAttenuationF and applied per sample in process_MixAndTrim, where a
    ''' factor of exactly 1 with no trim automation skips the multiply.
    ''' </summary>
    Public Property Trim As Double
        Get
            Return dB_Functions.Get_dB_from_Factor(TrimAttenuationF)
        End Get
        Set(value As Double)
            TrimAttenuationF = dB_Functions.Get_Factor_from_dB(value)
        End Set
    End Property
    ''' <summary>
    ''' Set in dB and stored as VolumeAttenuationF, which is handed to Util.GenerateAutomation
    ''' together with VolumeAuto.
    ''' </summary>
    Public Property Volume As Double
        Get
            Return dB_Functions.Get_dB_from_Factor(VolumeAttenuationF)
        End Get
        Set(value As Double)
            VolumeAttenuationF = dB_Functions.Get_Factor_from_dB(value)
        End Set
    End Property

    ''' <summary>
    ''' Only the exact VSTFx type is checked, and only instruments are rejected with an exception;
    ''' other objects are appended with no duplicate check, and format checks wait until Init.
    ''' </summary>
    Public Sub PlugChannel(ByVal wObj As DataFlow_ParentClass)

        'Exceptions - VST Linking
        If wObj.GetType Is GetType(VSTFx) Then
            Dim [cObj] As VSTFx = DirectCast(wObj, VSTFx)
            If [cObj].Info.isInstrument Then Throw New Exception("AudioChannel::PlugChannel" & vbCrLf & "Invalid source channel (VST Instrument)")
        End If

        Inputs.Add(wObj)
    End Sub

    ''' <summary>
    ''' Sizes the work arrays from BufferSize_Samples, then initialises outputs, snapshot,
    ''' automation, effects and inputs in that order. An effect or input failure returns False with
    ''' its ErrorString copied, a format mismatch throws, and Initialized is set only when every
    ''' step passes.
    ''' </summary>
    Public Overrides Function Init(StartSampleN As Int64, BufferSize_Samples As Integer, EngineSampleRate As Integer, InitNextChildObj As Boolean) As Boolean

        wBufferSize = BufferSize_Samples

        Out_DirectOut.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)
        Out_PreFader.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)


        ' ReDim takes an upper bound, so each array gets one element more than the count given.
        ReDim VolumeAuto(BufferSize_Samples)
        ReDim TrimAuto(BufferSize_Samples)
        ReDim PanAuto(BufferSize_Samples * TotalChannels)
        ReDim Buffer(BufferSize_Samples * TotalChannels)

        ' Duration of one buffer in milliseconds, one snapshot pair being written per buffer: 512
        ' samples at 48000 Hz give about 10.67.
        RecordingSnapshot.RatioMS = (BufferSize_Samples / EngineSampleRate) * 1000
        RecordingSnapshot.Init(StartSampleN, BufferSize_Samples)

        'Init Automation
        For Each cAutom In AutomationObjs
            cAutom.Init(StartSampleN)
        Next

        'Init VST FX
        For Each wVSTFX In FXList
            wVSTFX.InputObj = Me
            wVSTFX.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers
            If wVSTFX.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, True) = False Then
                ErrorString = wVSTFX.ErrorString
                Return False
            End If
        Next

        'Init Inputs
        For Each wChObj In Inputs
            ' The constructor sets InitializeInputs to True, so inputs are initialised even when
            ' InitNextChildObj is False unless that field is changed.
            If InitializeInputs Or InitNextChildObj Then
                If wChObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                    ErrorString = wChObj.ErrorString
                    Return False
                End If
            End If
            With wChObj
                'Validity Check (Track Only?)
                If .DataInfo.DataMode <> DataInfo.DataMode Then
                    Throw New Exception("AudioChannel::Init" & vbCrLf &
                                              "Channel input with invalid format or channels number")
                End If

                'Validity Check (Track Only?)
                If .DataInfo.SampleDataMode <> DataInfo.SampleDataMode Then
                    Throw New Exception("AudioChannel::Init" & vbCrLf &
                                              "Channel input with invalid format or channels number")
                End If

                'Validity Check (Track Only?)
                If .DataInfo.SampleRate <> DataInfo.SampleRate Then
                    Throw New Exception("AudioChannel::Init" & vbCrLf &
                                              "Channel input with invalid format or channels number")
                End If
            End With

            'Validity Check (Track Only?)
            If wChObj.TotalChannels <> TotalChannels Then
                Throw New Exception("AudioChannel::Init" & vbCrLf &
                                          "Channel input with invalid format or channels number")
            End If
        Next

        'Init Average Levelmeter
        ReDim wAverageLevel_Left(AverageLevel_BitMask)
        ' Reallocating to BitMask + 1 entries also zeroes readings from a previous run.
        ReDim wAverageLevel_Right(AverageLevel_BitMask)

        Me.Initialized = True
        Return True
    End Function

    ''' <summary>
    ''' Resets both meters to count 0, so reading starts at entry 0 at once. Returns False without
    ''' starting anything if Init has not succeeded since the last Free; a failing effect or input
    ''' returns False, and objects already started stay started.
    ''' </summary>
    Public Overrides Function Start() As Boolean

        'Reset Average/Peak Levels
        RECAverageLevel_PrevL = 0           'Legacy
        RECAverageLevel_PrevR = 0           'Legacy
        AverageLevel_PrevL = 0              'Legacy
        AverageLevel_PrevR = 0              'Legacy
        AverageLevel_ArrayIndex = 0
        AverageLevel_Counter = 0
        RECAverageLevel_Counter = 0
        RECAverageLevel_ArrayIndex = 0

        If Initialized = True Then

            AvoidProcessing = True                  'Avoid FX processing till input present  

            'Start FX
            For Each wFX In FXList
                If wFX.Start() = False Then
                    ErrorString = wFX.ErrorString
                    Return False
                End If
            Next

            'Start INPUTS
            For Each wChObj In Inputs
                If wChObj.Start() = False Then
                    ErrorString = wChObj.ErrorString
                    Return False
                End If
            Next

            'Set Flags
            LastRequestedSample = -1
            ' LastRequestedSample was set to -1 just above so the first request is not taken as a
            ' repeat; Started lets RequestData_Internal run.
            Started = True

            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Stops effects and inputs without checking their results and always returns True; buffers and
    ''' Initialized are kept, so Start can follow without Init.
    ''' </summary>
    Public Overrides Function [Stop]() As Boolean

        'Stop FX
        For Each cFX In FXList
            cFX.Stop()
        Next

        'Stop NCHANNELS
        For Each cBobj In Inputs
            cBobj.Stop()
        Next

        'Set flag
        Started = False

        Return True             'OK

    End Function
    ''' <summary>
    ''' The snapshot is emptied in either case. A full release frees every effect and input; a
    ''' temporary one frees only inputs whose source object is a DeviceInput, leaving effects and
    ''' other inputs allocated. Init must run again before Start.
    ''' </summary>
    Public Overrides Function Free(TemporaryRelease As Boolean) As Boolean

        RecordingSnapshot.Clear()

        If TemporaryRelease = False Then

            'Free FX
            For Each cFX In FXList
                cFX.Free(TemporaryRelease)
            Next

            'Free Inputs
            For Each cBobj In Inputs
                cBobj.Free(TemporaryRelease)
            Next
        Else
            'Free Physical Inputs only (returns stored resources)
            Dim cSource As Object
            For Each cBobj In Inputs
                cSource = Util.GetSourceObj(cBobj)
                If TypeOf (cSource) Is DeviceInput Then
                    cBobj.Free(TemporaryRelease)
                End If
            Next
        End If

        Initialized = False
        Return True
    End Function

    ''' <summary>
    ''' Fixes the format as 32-bit float stereo with separate channel halves, which inputs must
    ''' match at Init; Pan, Trim and Volume at 0 go through their setters so the linear factors are
    ''' filled in.
    ''' </summary>
    Public Sub New(SampleRate As Integer)
        'Set Pan/Volume
        InitializeInputs = True

        'Default Input Format
        DataInfo.BitsPerSamples = 32
        DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        DataInfo.SampleRate = SampleRate
        TotalChannels = 2

        'Create Object ID
        ObjectID = AE.IDCounter

        'Set default Value
        Pan = 0
        Trim = 0
        Volume = 0
    End Sub

    ''' <summary>
    ''' Each gain starts from its index-0 value and accumulates per-sample increments, so automation
    ''' ramps spread across the buffer; the product of volume and side pan scales each half of
    ''' Buffer.
    ''' </summary>
    Private Sub process_VolumeAndPan(SampleNumber As Int64, RequestedSamples As Integer)
        Dim wAMobj As AutomationClass
        'Get Automation Volume
        Dim wAutom_Volume As Boolean = Util.GenerateAutomation(AutomationObjs, AutomationClass.AutomationType_ENUM.Volume, VolumeAuto, VolumeAttenuationF, SampleNumber, RequestedSamples)

        'Pan
        For Each wAMobj In AutomationObjs
            ' A found Pan object leaves wAMobj pointing at it through Exit For; otherwise the Else
            ' branch or an empty list leaves it Nothing, which the test below relies on.
            If wAMobj.AutomationType = AutomationClass.AutomationType_ENUM.Pan Then
                wAMobj.GenerateAudioRuntimeValues(SampleNumber, RequestedSamples)
                ' PanAuto now refers to the automation object's own array, so zeroing its start
                ' entries below writes into that array.
                PanAuto = wAMobj.Runtime_AddValues
                Exit For
            Else
                wAMobj = Nothing
            End If
        Next
        If wAMobj Is Nothing Then
            'Copy Empty Array
            Array.Copy(AutomationClass.EmptyValueArray, PanAuto, RequestedSamples * 2)
            PanAuto(0) = PanAttenuationLeftF
            PanAuto(RequestedSamples) = PanAttenuationRightF
        End If

        Dim wMaxCount As Integer
        Dim wCount As Integer

        Dim wVolume As Single
        Dim wPanL As Single
        Dim wPanR As Single
        wMaxCount = RequestedSamples
        wVolume = CSng(VolumeAuto(0))
        wPanL = CSng(PanAuto(0))
        wPanR = CSng(PanAuto(wMaxCount))
        ' Start values are zeroed after being read so adding index 0 in the loop does not count
        ' them twice.
        VolumeAuto(0) = 0
        PanAuto(0) = 0
        PanAuto(wMaxCount) = 0
        For wCount = 0 To RequestedSamples - 1
            wVolume = CSng(wVolume + VolumeAuto(wCount))
            wPanL = CSng(wPanL + PanAuto(wCount))
            wPanR = CSng(wPanR + PanAuto(wCount + wMaxCount))
            Buffer(wCount) = CSng(Buffer(wCount) * (wVolume * wPanL))
            Buffer(wCount + wMaxCount) = CSng(Buffer(wCount + wMaxCount) * (wVolume * wPanR))
        Next
    End Sub

    ''' <summary>
    ''' Requests each input, records levels and snapshot data for hardware inputs, and mixes the
    ''' enabled ones, copying the first and summing the rest. Returns how many inputs were mixed;
    ''' with none, Buffer is cleared and trim and phase are skipped.
    ''' </summary>
    Private Function process_MixAndTrim(SampleNumber As Int64, RequestedSamples As Integer) As Integer
        Dim wFirstCopy As Boolean = True            'On First Sample just copy instead of sum
        Dim wMergeCounter As Integer
        Dim wMaxCount As Integer = RequestedSamples * 2
        For Each cInput As DataFlow_ParentClass In Inputs
            With cInput
                'Exceptions - Non Stereo channels
                If .TotalChannels <> 2 Then Throw New Exception("AudioChannel::process_MixAndTrim" & vbCrLf &
                                                                            "Non stereo channel found. Use InternalConnector to convert")


                'Check if valid
                Dim ObjEnabled As Boolean = False
                ' Hardware and preview inputs are always requested; others only in
                ' PlaybackOrRecording mode without RecordingMute. A hardware input is still
                ' requested and metered when MonitorInput keeps it out of the mix.
                If Mode = AudioChannelMode_Enum.PlaybackOrRecording And RecordingMute = False Then ObjEnabled = True
                If .ObjectType = AudioDataFlow_ObjEnum.HardwareInput Or .ObjectType = AudioDataFlow_ObjEnum.AudioPreview Then ObjEnabled = True
                If ObjEnabled = True AndAlso .RequestData(SampleNumber, RequestedSamples) = RequestDataResult.Valid Then

                    'Input Average Levels (RECORDING)
                    If .ObjectType = AudioDataFlow_ObjEnum.HardwareInput Then
                        Dim wAVG_L As Double
                        Dim wAVG_R As Double

                        'Wave Snapshot
                        Util.GetAVGLevel(.Buffer, wBufferSize, .TotalChannels, wAVG_L, wAVG_R)
                        If RecordingSnapshot.Enabled = True Then
                            With RecordingSnapshot
                                ' Slot index is the number of whole buffers since
                                ' StartSampleNumber, times two for the L,R pair: with 512-sample
                                ' buffers, a request at StartSampleNumber + 1024 writes slots 4
                                ' and 5. Recomputed each time, so a skipped buffer leaves a zero
                                ' pair.
                                .TotalData = CInt((SampleNumber - .StartSampleNumber) * .CorrectionFactor) * 2
                                ' Levels are scaled to the full UInt16 range and clamped, so 0.25
                                ' gives 16384.
                                .SnapshotData(.TotalData) = CUShort(Util.FixBound(CInt(wAVG_L * 65535), 0, 65535))
                                .SnapshotData(.TotalData + 1) = CUShort(Util.FixBound(CInt(wAVG_R * 65535), 0, 65535))
                                If .TotalData - 2 > 0 Then
                                    ' When the previous left value is zero and the current one is
                                    ' not, both previous values get half of the current ones,
                                    ' softening the step after a gap; the pair at index 0 is never
                                    ' filled this way, since TotalData must be at least 4.
                                    If .SnapshotData(.TotalData - 2) = 0 And .SnapshotData(.TotalData) > 0 Then
                                        .SnapshotData(.TotalData - 2) = CUShort(.SnapshotData(.TotalData) \ 2)
                                        .SnapshotData(.TotalData - 1) = CUShort(.SnapshotData(.TotalData + 1) \ 2)
                                    End If
                                End If

                                .TotalData += 2         'Increase 2 as L,R Channels written
                                ' Grows by 10000 entries once the next pair would pass
                                ' CurArraySize; ReDim Preserve keeps what was written.
                                If .TotalData + 2 > .CurArraySize Then
                                    .CurArraySize += 10000
                                    ReDim Preserve .SnapshotData(.CurArraySize)
                                End If
                            End With
                        End If


                        wRECAverageLevel_Left(RECAverageLevel_ArrayIndex) = wAVG_L
                        wRECAverageLevel_Right(RECAverageLevel_ArrayIndex) = wAVG_R

                        RECAverageLevel_ArrayIndex = (RECAverageLevel_ArrayIndex + 1) And AverageLevel_BitMask
                        RECAverageLevel_Counter += 1
                    End If

                    'MIX
                    If .ObjectType <> AudioDataFlow_ObjEnum.HardwareInput OrElse
                        (.ObjectType = AudioDataFlow_ObjEnum.HardwareInput And MonitorInput = True) Then
                        ' Sums cover wMaxCount values, both halves of the stereo buffer.
                        If wFirstCopy = True Then
                            Array.Copy(.Buffer, Buffer, RequestedSamples * TotalChannels)
                            wFirstCopy = False
                        Else
                            For count As Integer = 0 To wMaxCount - 1
                                Buffer(count) += .Buffer(count)
                            Next
                        End If

                        wMergeCounter += 1
                    End If
                End If
            End With
        Next
        ' Zeroed so effects and meters see silence when nothing was mixed.
        If wFirstCopy = True Then
            Array.Clear(Buffer, 0, wMaxCount)
        Else
            'APPLY - Trim
            Dim wAuto_Trim As Boolean = Util.GenerateAutomation(AutomationObjs, AutomationClass.AutomationType_ENUM.Trim, TrimAuto, TrimAttenuationF, SampleNumber, RequestedSamples)
            Dim wMaxCount_Trim As Integer = RequestedSamples - 1

            Dim wsngTrim As Single = CSng(TrimAuto(0))
            TrimAuto(0) = 0
            ' Fast path: with no trim automation and a factor of exactly 1, only phase inversion
            ' may be needed, so the multiply loop is avoided.
            If wAuto_Trim = False And TrimAttenuationF = 1 Then
                If PhaseInvert = True Then
                    For wCount As Integer = 0 To wMaxCount_Trim
                        Buffer(wCount) = Buffer(wCount) * -1
                        Buffer(wCount + RequestedSamples) = Buffer(wCount + RequestedSamples) * -1
                    Next
                End If
                Return wMergeCounter
            End If
            ' Otherwise the trim gain starts at TrimAuto(0) and accumulates per-sample increments,
            ' multiplied by -1 when PhaseInvert is set.
            Dim sngPhase As Single = 1
            If PhaseInvert = True Then sngPhase = -1
            For wCount As Integer = 0 To wMaxCount_Trim
                wsngTrim = CSng(wsngTrim + TrimAuto(wCount))
                Buffer(wCount) = CSng(Buffer(wCount) * (wsngTrim * sngPhase))
                Buffer(wCount + RequestedSamples) = CSng(Buffer(wCount + RequestedSamples) * (wsngTrim * sngPhase))
            Next
        End If
        Return wMergeCounter
    End Function

    ''' <summary>
    ''' Adds under SyncLockOBJ; on a started channel the object is initialised at sample 0, not at
    ''' the current position.
    ''' </summary>
    Public Sub Automation_Add(
      AutomationOBJ As AutomationClass)

        SyncLock SyncLockOBJ
            AutomationObjs.Add(AutomationOBJ)                                     'We can input a Shared Automation class from another opened project
            If Started = True Then AutomationOBJ.Init(0)
        End SyncLock

    End Sub
    ''' <summary>
    ''' Same lock as LockChannel; Automation_UnLockChannel must follow on the same thread.
    ''' </summary>
    Public Sub Automation_LockChannel()
        Monitor.Enter(SyncLockOBJ)
    End Sub
    Public Sub Automation_UnLockChannel()
        Monitor.Exit(SyncLockOBJ)
    End Sub
    Public Sub Automation_Remove(
      AutomationOBJ As AutomationClass)

        'Manage multithreading (but not automation.Generate...)
        SyncLock SyncLockOBJ
            ' List.Remove does nothing when the object is not in the list.
            AutomationObjs.Remove(AutomationOBJ)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The getter returns the stored pan value; the setter turns it into the two linear side
    ''' factors.
    ''' </summary>
    Public Property Pan As Double
        Get
            Return curPanValue
        End Get
        Set(value As Double)
            curPanValue = value
            ' The helper writes dB attenuations into the factor fields, which are then negated and
            ' converted to linear factors in place, so they hold dB only between these lines.
            dB_Functions.Get_dBAttenuation_From_Pan(value, PanAttenuationLeftF, PanAttenuationRightF)
            PanAttenuationLeftF = dB_Functions.Get_Factor_from_dB(0 - PanAttenuationLeftF)
            PanAttenuationRightF = dB_Functions.Get_Factor_from_dB(0 - PanAttenuationRightF)
        End Set
    End Property


    ''' <summary>
    ''' SnapshotData holds L,R pairs of scaled averages, TotalData is the next free index and
    ''' CurArraySize the array's current upper bound.
    ''' </summary>
    Public Class WaveSnapshot
        Implements ICloneable
        Public SnapshotData() As UInt16
        Public TotalData As Integer
        Public StartSampleNumber As Long
        ''' <summary>
        ''' Init sets this to the duration of one buffer, the time covered by each L,R pair.
        ''' </summary>
        Public RatioMS As Double = 0                        'Ratio (Milliseconds) of 1 sample
        ''' <summary>
        ''' Init sets it to 1 / buffer size, turning a sample offset into a buffer count.
        ''' </summary>
        Public CorrectionFactor As Double                   'To correct the final Remaining value Rounding when used as 'ByPass'
        Public Enabled As Boolean                           'If snapshot has to be taken
        Public CurArraySize As Integer

        ''' <summary>
        ''' Restarts the history at the given engine sample without clearing the array, so older
        ''' values past the new writes remain.
        ''' </summary>
        Public Sub ResetDataCounter(EngineCurSample As Long)
            TotalData = 0
            StartSampleNumber = EngineCurSample
        End Sub

        ''' <summary>
        ''' Allocates 10001 entries and leaves collection disabled until a caller sets Enabled.
        ''' </summary>
        Public Sub Init(EngineCurSample As Long, BufferSize As Integer)
            'Init Bypass
            CorrectionFactor = 1 / BufferSize 'Bypass Correction Factor
            Enabled = False
            ReDim SnapshotData(10000)
            CurArraySize = 10000
            TotalData = 0
            StartSampleNumber = EngineCurSample
        End Sub
        ''' <summary>
        ''' Drops the array entirely; Init must run before data can be written again.
        ''' </summary>
        Public Sub Clear()
            TotalData = 0
            CurArraySize = -1
            StartSampleNumber = -1
            Enabled = False
            SnapshotData = Nothing
        End Sub
        ''' <summary>
        ''' Copies only the first TotalData values into a new array with spare slots past TotalData,
        ''' so the clone keeps no shared storage with this instance; other fields come from
        ''' MemberwiseClone.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim wArray(TotalData + 10) As UInt16
            Array.Copy(SnapshotData, wArray, TotalData)

            Dim result = DirectCast(MemberwiseClone(), WaveSnapshot)
            result.SnapshotData = wArray
            result.CurArraySize = TotalData + 10
            Return result

        End Function
    End Class
End Class
