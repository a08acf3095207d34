' Sends audio pulled from a source object to a sound device through a BASS push stream. Init opens
' the requested device, creates a two-channel stream and sizes an interleave buffer. PushData then
' asks SourceChannel for a block, interleaves it into that buffer and queues it on the stream.
' Start and Stop drive the source and the stream together. SourceChannel must be assigned before
' Init, and InitializedDevice records which device is open, so a later Init for another device
' frees the old one first.
Imports AudioEngine.Bass.BassModule

Public Class AudioWDMOutput
    ''' <summary>
    ''' Sentinel held in InitializedDevice while no device is open; Init and Free compare against
    ''' it.
    ''' </summary>
    Private Const intFALSE As Integer = -11111

    Protected streamHandle As Integer
    Public ErrorString As String
    Private InitializedDevice As Integer = intFALSE
    Private Const TotalChannels As Integer = 2
    Private Buffer() As Single
    'Push stream data to be played
    Public SourceChannel As DataFlow_ParentClass

    Public Function Init(ByVal DeviceID As Integer, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer) As Boolean
        ' Room for BufferSize_Samples frames of TotalChannels values each, e.g. 1024 samples give
        ' 2048 Single slots; this runs before the early return, so a repeated Init for the same
        ' device still resizes the buffer.
        ReDim Buffer(BufferSize_Samples * TotalChannels - 1)

        SourceChannel.TotalChannels = TotalChannels

        ' Switching to a different device releases the old one; Free resets InitializedDevice, so
        ' the equality check below fails and a fresh BASS_Init follows.
        If InitializedDevice <> intFALSE Then
            If DeviceID <> InitializedDevice Then
                Free()
            End If
        End If

        'Already inicialized
        If DeviceID = InitializedDevice Then Return True

        'Try to initialize a new device
        Dim retVal_init As Integer = BASS_Init(DeviceID, EngineSampleRate, 256, AE.mainHWND, 0)
        ' Cleared before the result is checked, so every failure path leaves no device recorded as
        ' open.
        InitializedDevice = intFALSE
        ' A device that BASS reports as already initialised is treated as success and still gets a
        ' new stream.
        If retVal_init <> 0 OrElse BASS_ErrorGetCode() = BASSErrors.BASS_ERROR_ALREADY Then
            'Bass inicializado correctamente o ya estaba inicializado

            'Check if the push stream is ok
            streamHandle = BASS_StreamCreate(EngineSampleRate, TotalChannels, 256, -1, 0)
            If streamHandle = 0 Then
                ' Releases the device just opened, so a failed stream creation does not leave it
                ' held.
                BASS_Free()
                ErrorString = "Error creating Push stream"
                Return False
            End If

            InitializedDevice = DeviceID
            Return True
        Else
            'Unable to open the device
            Select Case BASS_ErrorGetCode()
                ' Error codes not listed here leave ErrorString holding whatever it held before.
                Case BASSErrors.BASS_ERROR_DX
                    ErrorString = "BASS_ERROR_DX"
                Case BASSErrors.BASS_ERROR_DEVICE
                    ErrorString = "BASS_ERROR_DEVICE"
                Case BASSErrors.BASS_ERROR_ALREADY
                    ErrorString = "BASS_ERROR_ALREADY"
                Case BASSErrors.BASS_ERROR_DRIVER
                    ErrorString = "BASS_ERROR_DRIVER"
                Case BASSErrors.BASS_ERROR_FORMAT
                    ErrorString = "BASS_ERROR_FORMAT"
                Case BASSErrors.BASS_ERROR_MEM
                    ErrorString = "BASS_ERROR_MEM"
                Case BASSErrors.BASS_ERROR_NO3D
                    ErrorString = "BASS_ERROR_NO3D"
                Case BASSErrors.BASS_ERROR_UNKNOWN
                    ErrorString = "BASS_ERROR_UNKNOWN"
            End Select
        End If
        Return False
    End Function

    Public ReadOnly Property PushStreamHandle() As Integer
        Get
            Return streamHandle
        End Get
    End Property

    Public Function PushData(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As Boolean
        'Process the samples requested from Bass to fill the push buffer

        Dim RequestResult As DataFlow_ParentClass.RequestDataResult
        ' The source fills its own Buffer for the requested range; only a Valid result sends data,
        ' and any other result queues nothing.
        RequestResult = SourceChannel.RequestData(SampleNumber, RequestedSamples)

        'Proceed to the data process if a valid buffer has been got
        If RequestResult = DataFlow_ParentClass.RequestDataResult.Valid Then

            ' Buffer was sized in Init for BufferSize_Samples frames, so RequestedSamples is
            ' expected to stay within that count.
            AudioDataConversion.InterleaveData(SourceChannel.Buffer, Buffer, TotalChannels, RequestedSamples)

            ' Length is in bytes: if AE.FloatSize is 4, the size of a Single, then 512 samples
            ' times 2 channels give 4096 bytes.
            Call BASS_StreamPutData(streamHandle, Buffer, RequestedSamples * TotalChannels * AE.FloatSize)
        End If
    End Function

    Public Function Start() As Boolean
        SourceChannel.Start()
        BASS_ChannelPlay(streamHandle, 1)
    End Function

    ''' <summary>
    ''' Stop pauses the stream rather than freeing it, so a later Start resumes the same stream
    ''' handle.
    ''' </summary>
    Public Function [Stop]() As Boolean
        SourceChannel.Stop()
        BASS_ChannelPause(streamHandle)
    End Function

    Public Function Free() As Boolean
        If InitializedDevice <> intFALSE Then
            ' Selects the recorded device first, so BASS_Free releases that device rather than
            ' whichever one is current.
            BASS_SetDevice(InitializedDevice)
            BASS_Free()
        End If
        InitializedDevice = intFALSE
    End Function
End Class
