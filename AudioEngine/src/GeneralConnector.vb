''' <summary>
''' Adapts one upstream dataflow object to this connector's format: 32-bit float, separate channel
''' blocks, the engine sample rate and, by default, two channels. Init initialises the input when
''' asked, derives SampleRateFactor as input rate over engine rate, and sizes Buffer.
''' RequestData_Internal then pulls from the input, splits interleaved data into TempBuffer,
''' linearly resamples when the rates differ, and maps 2→1 or 1→2 channels into Buffer. Bit depth
''' and sample format are not converted here, and a mismatch in either throws. Start must run before
''' requests, because it resets LastRequestedSample to -1 so the first request is never treated as a
''' repeat.
''' </summary>
Public Class GeneralConnector
    Inherits DataFlow_ParentClass


    '*****************************************************
    'SETUP
    '*****************************************************
    'Object to process
    Public InputObj As DataFlow_ParentClass


    '*****************************************************
    'PROCESS VARIABLES
    '*****************************************************
    Private SampleRateFactor As Double
    Private BufferRequestSize_BYTES As Integer
    Private BufferSize As Integer
    Private TempBuffer() As Single


    '*****************************************************
    'MAIN FUNCTIONS
    '*****************************************************
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        'Already called here
        'Buffer already filled from previous call
        If (SampleNumber = LastRequestedSample) Then
            ' A repeated request for the same position skips the input entirely and leaves Buffer
            ' exactly as the previous call produced it.
            Return RequestDataResult.Valid
        End If

        '********************************************************************************************************
        'ADJUST SAMPLE RATE
        '********************************************************************************************************
        'ADJUSTED TEMP BUFFER SIZE
        ReDim TempBuffer((Int(RequestedSamples * SampleRateFactor) * InputObj.TotalChannels) - 1)

        '*************************************
        'REQUEST AUDIO DATA
        '*************************************
        Dim retV As RequestDataResult
        ' TempBuffer holds Int(N * SampleRateFactor) samples per input channel. Example: a
        ' 44100 Hz input in a 48000 Hz engine gives 0.91875, so N = 512 yields 470 per
        ' channel, 940 for stereo.
        With InputObj
            ' With the same rate, sample format and bit depth, the position and count pass through
            ' unchanged and no resampling is done.
            If .DataInfo.SampleRate = DataInfo.SampleRate AndAlso _
               .DataInfo.SampleDataMode = DataInfo.SampleDataMode AndAlso _
               .DataInfo.BitsPerSamples = DataInfo.BitsPerSamples AndAlso _
               True Then
                retV = InputObj.RequestData(SampleNumber, RequestedSamples)
                ' A non-Valid result does not return early in this branch. TempBuffer keeps the
                ' zero-filled array from the ReDim above, and the channel step below still runs
                ' before retV is returned.
                If retV = RequestDataResult.Valid Then
                    ' DeInterleave_Audio reassigns TempBuffer itself, so afterwards TempBuffer may
                    ' be the input's own array rather than the one sized above.
                    DeInterleave_Audio(InputObj.Buffer, TempBuffer)
                    'Update Callback count
                    LastRequestedSample = SampleNumber
                End If
            ElseIf (.DataInfo.SampleDataMode <> DataInfo.SampleDataMode) OrElse _
                   (.DataInfo.BitsPerSamples <> DataInfo.BitsPerSamples) Then
                ' Only the sample rate may differ between input and output. A format or bit-depth
                ' difference is rejected here.
                Throw New Exception("GeneralConnector::RequestData" & vbNewLine & _
                                    "Input Channel should handle bit conversion")
            Else
                ' Position and count are scaled to the input's rate, e.g. 512 samples become
                ' Math.Round(470.4) = 470. The scaled position is kept as a Long.
                retV = InputObj.RequestData(CLng(SampleNumber * SampleRateFactor), CInt(Math.Round(RequestedSamples * SampleRateFactor)))
                If retV = RequestDataResult.Valid Then
                    DeInterleave_Audio(InputObj.Buffer, TempBuffer)
                    'Update Callback count
                    LastRequestedSample = SampleNumber
                Else
                    ' On failure, Buffer is left untouched and the input's result is passed back.
                    Return retV
                End If
                'If necessary ReSample AudioData
                ReSample(TempBuffer, Buffer, RequestedSamples)
                ' ReSample wrote into Buffer; the result is copied into a new TempBuffer array,
                ' enlarged if needed, so the channel step below reads TempBuffer in every
                ' branch.
                If TempBuffer.Count < Buffer.Count Then
                    ReDim TempBuffer(Buffer.Count - 1)
                Else
                    ReDim TempBuffer(TempBuffer.Count - 1)
                End If
                Array.Copy(Buffer, TempBuffer, Buffer.Count)
            End If
        End With

        ' Channel mapping reads TempBuffer as consecutive per-channel blocks. Only stereo→mono and
        ' mono→stereo are handled; any other mismatch throws.
        If InputObj.TotalChannels <> Me.TotalChannels Then
            If (InputObj.TotalChannels = 2) And (Me.TotalChannels = 1) Then
                ' The mono sum uses BufferSize from Init as the channel length, not
                ' RequestedSamples.
                ConvertStereoToMono(TempBuffer, Buffer)
            ElseIf (InputObj.TotalChannels = 1) And (Me.TotalChannels = 2) Then
                ConvertMonoToStereo(TempBuffer, Buffer, RequestedSamples)
            Else
                Throw New Exception("GeneralConnector::RequestData" & vbNewLine & _
                                "Channel Conversion not supported")
            End If
        Else
            ' With equal channel counts, Buffer becomes TempBuffer itself and no copy is made.
            ' That array may be the input's own buffer after DeInterleave_Audio.
            Buffer = TempBuffer
        End If
        Return retV
    End Function


    ''' <summary>
    ''' Always sets the TempBuffer field. Interleaved multichannel input is split into
    ''' OutputBuffer, with frames = OutputBuffer.Count \ InputObj.TotalChannels; separate or mono input
    ''' is used as is, so TempBuffer then refers to the input's array rather than a copy.
    ''' </summary>
    Private Sub DeInterleave_Audio(ByRef InputBuffer() As Single, ByRef OutputBuffer() As Single)
        If InputObj.DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Interleave Then
            If InputObj.TotalChannels > 1 Then
                ' The frame count comes from the output length. For example, a stereo TempBuffer
                ' of 940 elements gives 470 frames to split.
                AudioDataConversion.DeInterleave_Buffer(InputBuffer, OutputBuffer, InputObj.TotalChannels, OutputBuffer.Count \ InputObj.TotalChannels)
                TempBuffer = OutputBuffer
            Else
                TempBuffer = InputBuffer
            End If
        Else
            TempBuffer = InputBuffer
        End If
    End Sub

    ''' <summary>
    ''' Linear interpolation per channel, from InputSampleNumber input frames to RequestedSamples
    ''' output frames. Output channel c starts at (c-1)·RequestedSamples and input channel c at
    ''' (c-1)·Int(RequestedSamples·SampleRateFactor). Example with 470 in and 512 out: Factor is
    ''' about 0.918, so output 100 maps to input position 91.8 and mixes input 91 at weight 0.2 with
    ''' input 92 at weight 0.8.
    ''' </summary>
    Private Sub ReSample(ByRef InputBuffer() As Single, ByRef OutputBuffer() As Single, ByVal RequestedSamples As Integer)
        Dim RequestedSamples_1 As Integer = RequestedSamples - 1

        'Proess Channel=Channel
        For nChannel As Integer = 1 To InputObj.TotalChannels
            'Calculate offsets for fast index access in MultiChannel Buffer
            Dim InputSampleNumber As Integer = CInt(InputBuffer.Count / InputObj.TotalChannels)
            Dim nBufferOut As Integer = (nChannel - 1) * RequestedSamples
            Dim nBufferIn As Integer = CInt(((nChannel - 1) * Int(RequestedSamples * SampleRateFactor)))

            'Init parameters for Interpolation restricted to 1:1 and 1:2 conversion
            Dim Factor As Double = (InputSampleNumber / RequestedSamples)
            Dim RequestedSamples_Interpolation_1 As Integer = RequestedSamples_1
            ' Keeps index+1 inside the channel. With 470→512, Int(511·0.918)+1 = 470 reaches the
            ' end, so the limit drops by CInt(1/0.918) = 1, to 510. Output 511 is then filled by
            ' the loop below.
            If Int(RequestedSamples_Interpolation_1 * Factor) + 1 >= InputSampleNumber Then
                RequestedSamples_Interpolation_1 = RequestedSamples_Interpolation_1 - CInt(1 / Factor)
            End If
            'Interpolate Data OUT=IN
            For nBufferOut_Rel As Integer = 0 To RequestedSamples_Interpolation_1
                Dim BufferIn_I_Exact As Double = nBufferOut_Rel * Factor
                Dim BufferIn_I_First As Double = Int(BufferIn_I_Exact)
                Dim BufferIn_I_Int As Integer = CInt(Int(BufferIn_I_Exact))
                Dim Interpolant1 As Double = 1 - (BufferIn_I_Exact - BufferIn_I_First)
                Dim Interpolant2 As Double = 1 - Interpolant1
                OutputBuffer(nBufferOut_Rel + nBufferOut) = CSng((InputBuffer(BufferIn_I_Int + nBufferIn) * Interpolant1) + _
                                       (InputBuffer(BufferIn_I_Int + 1 + nBufferIn) * Interpolant2))
            Next
            ' Output frames past the interpolation limit repeat the channel's last input sample.
            For nBufferOut_Rel As Integer = RequestedSamples_Interpolation_1 + 1 To RequestedSamples_1
                OutputBuffer(nBufferOut_Rel + nBufferOut) = InputBuffer(nBufferIn + InputSampleNumber - 1)
            Next


        Next
    End Sub
    ''' <summary>
    ''' Left and right are added without scaling, so 0.5 and 0.5 give 1.0. The right block is read
    ''' at offset BufferSize.
    ''' </summary>
    Private Sub ConvertStereoToMono(ByRef InputBuffer() As Single, ByRef OutputBuffer() As Single)
        Dim RequestedSamples_1 As Integer = BufferSize - 1
        For n As Integer = 0 To RequestedSamples_1
            OutputBuffer(n) = InputBuffer(n) + InputBuffer(BufferSize + n)
        Next
    End Sub

    ''' <summary>
    ''' The single input block is written to both halves of OutputBuffer: left at 0 and right at
    ''' RequestedSamples.
    ''' </summary>
    Private Sub ConvertMonoToStereo(ByRef InputBuffer() As Single, ByRef OutputBuffer() As Single, ByVal RequestedSamples As Integer)
        Dim RequestedSamples_1 As Integer = RequestedSamples - 1
        For n As Integer = 0 To RequestedSamples_1
            OutputBuffer(n) = InputBuffer(n)
            OutputBuffer(n + RequestedSamples) = InputBuffer(n)
        Next
    End Sub

    '*****************************************************
    'INIT | INIT
    '*****************************************************
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        If (InputObj IsNot Nothing) Then

            'INIT CHILD OBJECT
            Dim initR As Boolean = False
            ' When neither flag is set, the method returns True before SampleRateFactor, Buffer
            ' and BufferSize are set, so those keep their values from any earlier Init.
            If InitializeInputs Or InitNextChildObj Then
                initR = InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj)
            Else
                Return True
            End If

            ' The factor uses the EngineSampleRate argument, not DataInfo.SampleRate. A 44100 Hz
            ' input in a 48000 Hz engine gives 0.91875; equal rates give 1 and take the
            ' pass-through path.
            SampleRateFactor = InputObj.DataInfo.SampleRate / EngineSampleRate
            ' Buffer holds one block of BufferSize_Samples per output channel; for example, 512 ×
            ' 2 = 1024 elements. Whatever TotalChannels holds at this point decides the size.
            ReDim Buffer(BufferSize_Samples * Me.TotalChannels - 1)
            BufferSize = BufferSize_Samples
            ErrorString = InputObj.ErrorString
            Return initR

        Else
            Throw New Exception("GeneralConnector::Init - Set InputOBJ")
        End If
    End Function

    Public Overrides Function Start() As Boolean
        If (InputObj IsNot Nothing) Then
            InputObj.Start()
        End If
        ' -1 cannot equal a requested position, so the first RequestData after Start always
        ' reaches the input.
        LastRequestedSample = -1
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean
        ' With no input set, the function falls through and returns the default value False. Free
        ' behaves the same way.
        If (InputObj IsNot Nothing) Then
            Return InputObj.Stop
        End If
    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        If (InputObj IsNot Nothing) Then
            Return InputObj.Free(TemporaryRelease)
        End If
    End Function

    '*****************************************************
    'CONSTRUCTOR
    '*****************************************************
    Public Sub New(ByVal SampleRate As Integer)
        ' The output format is fixed here. Init's format checks in RequestData_Internal compare
        ' the input against these values.
        wIsConnector = True
        ObjectID = AE.IDCounter
        DataInfo.BitsPerSamples = 32
        DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        DataInfo.SampleRate = SampleRate
        TotalChannels = 2

    End Sub

End Class
