''' <summary>
''' Acts as the last stage of a chain before one or two device outputs: it pulls each block from
''' InputObj and adapts the channel count to what this object outputs. Init checks the input's
''' format against the 32-bit float, separate-channel format set in the constructor, sizes Buffer,
''' optionally initializes the chain and requests the device outputs; Free releases them. Start and
''' Stop are passed straight to InputObj.
''' </summary>
Public Class OutputChannel
    Inherits DataFlow_ParentClass
    ' ****************************************************************************
    Public DeviceIDs(1) As DeviceID
    Public OutputDelaySamples As Integer = 0
    Public InputObj As DataFlow_ParentClass 'The next element in the chain
    Public InputChannel As Integer
    Private wBufferSize As Integer

    ''' <summary>
    ''' TotalChannels starts at 2 and is replaced by the input's count only when Init also
    ''' initializes the chain.
    ''' </summary>
    Public Sub New(ByVal SampleRate As Integer)
        DataInfo.BitsPerSamples = 32
        DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        DataInfo.SampleRate = SampleRate
        TotalChannels = 2
        ObjectID = IDCounter
    End Sub

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        ' Both checks run before anything is allocated or requested, so a failed check leaves no
        ' device requested.
        If InputObj Is Nothing Then Throw New System.Exception("OutputChannel::Init" & vbNewLine & "InputOBJ is empty")
        If InputObj.DataInfo.SameFormat(Me.DataInfo) = False Then Throw New System.Exception("OutputChannel::Init" & vbNewLine & "Format mismatch")

        wBufferSize = BufferSize_Samples
        ' Sized for the larger of the input's and this output's channels. Example: 512 samples
        ' stereo gives 1024 floats, left block first.
        Buffer = New Single(BufferSize_Samples * Math.Max(InputObj.TotalChannels, TotalChannels) - 1) {}
        ' When the chain is initialized here, TotalChannels follows the input, so
        ' RequestData_Internal takes the pass-through branch.
        If InitializeInputs Or InitNextChildObj Then
            If InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) Then
                TotalChannels = InputObj.TotalChannels
            Else
                Return False
            End If
        End If

        ' The first device is required in every mode; outputs are requested only in ASIO or WDM
        ' mode.
        If DeviceIDs(0) IsNot Nothing Then
            If DriverMode = DriverMode_Enum.ASIO OrElse DriverMode = DriverMode_Enum.WDM Then
                DeviceIDs(0).AsioOutputOBJ.Request()
            End If
        Else
            Throw New System.Exception("OutputChannel::Init" & vbNewLine & "DeviceID is empty")
        End If

        If DeviceIDs(1) IsNot Nothing Then
            If DriverMode = DriverMode_Enum.ASIO OrElse DriverMode = DriverMode_Enum.WDM Then
                DeviceIDs(1).AsioOutputOBJ.Request()
            End If
        Else
            ' A mono channel may leave the second device empty, but stereo needs both.
            If TotalChannels = 2 Then Throw New System.Exception("OutputChannel::Init" & vbNewLine & "DeviceID for second output is empty (Stereo)")
        End If

        Return True
    End Function


    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        ' Releases whichever devices are set, and only in ASIO or WDM mode; TemporaryRelease does
        ' not change what happens.
        If AE.DriverMode = AE.DriverMode_Enum.ASIO OrElse AE.DriverMode = AE.DriverMode_Enum.WDM Then
            If DeviceIDs(0) IsNot Nothing Then DeviceIDs(0).AsioOutputOBJ.Release()
            If DeviceIDs(1) IsNot Nothing Then DeviceIDs(1).AsioOutputOBJ.Release()
        End If
        Return True
    End Function


    Public Overrides Function Start() As Boolean
        Return InputObj.Start()
    End Function

    Public Overrides Function [Stop]() As Boolean
        Return InputObj.Stop()
    End Function

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        ' Pulls the block first, then adapts it; the input's result is returned unchanged.
        Dim Result As RequestDataResult = InputObj.RequestData(SampleNumber, RequestedSamples)
        If InputObj.TotalChannels = Me.TotalChannels Then
            ' The array is shared with the input rather than copied, so the buffer allocated in
            ' Init is replaced.
            Buffer = InputObj.Buffer
        ElseIf InputObj.TotalChannels = 1 And Me.TotalChannels = 2 Then
            ' Mono to stereo: the single block is copied to the left half at 0 and the right half
            ' at RequestedSamples.
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples)
            Array.Copy(InputObj.Buffer, 0, Buffer, RequestedSamples, RequestedSamples)
        ElseIf InputObj.TotalChannels = 2 And Me.TotalChannels = 1 Then
            ' Stereo to mono: InputChannel picks the block, offset by the buffer size from Init;
            ' example: size 512 and InputChannel 1 read from index 512.
            Array.Copy(InputObj.Buffer, wBufferSize * InputChannel, Buffer, 0, RequestedSamples)
        Else
            Throw New System.Exception("OutputChannel::Requestdata" & vbNewLine & "Number of channels not supported for output: " & InputObj.TotalChannels)
        End If
        Return Result
    End Function

End Class
