''' <summary>
''' Exposes a stereo pair from a VST object's output buffer as this connector's two separate channel
''' blocks. The connector never requests data from VSTInputObj. It copies or shares whatever that
''' object's Buffer holds, laid out as one wBufferSize block per output. VSTOutputChannel selects
''' the first channel of the pair. If it is the last output, that channel is duplicated to both
''' sides; if it is past the outputs, the request returns False. In loop-call mode one block is
''' served in two calls, and the second call reads at offset LoopCallRequestedSamples.
''' </summary>
Public Class VSTInstrumentConnector
    Inherits DataFlow_ParentClass

    Private wBufferSize As Integer

    Public VSTInputObj As VSTFx
    Public VSTOutputChannel As Integer

    '*****************************************************
    'INIT | CLOSE
    '*****************************************************
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        ' The upper bound is 2N, so Buffer has 2N+1 elements.
        ReDim Buffer(BufferSize_Samples * 2)
        Return True
    End Function

    '*****************************************************
    'MAIN FUNCTION
    '*****************************************************
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        If (VSTOutputChannel >= VSTInputObj.Info.numOutputs) Then
            Return RequestDataResult.False
        End If

        If (Not wLoopCallMode) Then
            If VSTOutputChannel = 0 Then
                ' Channel 0 shares VSTInputObj.Buffer itself, with no copy. Buffer then spans
                ' every plugin output, and the array from Init is dropped.
                Buffer = VSTInputObj.Buffer
            ElseIf VSTOutputChannel + 1 >= VSTInputObj.Info.numOutputs Then
                ' When the last output is selected, it is copied into both halves. With 3 outputs,
                ' channel 2 and wBufferSize 512, elements 1024..1535 go to both left and right.
                Array.Copy(VSTInputObj.Buffer, VSTOutputChannel * wBufferSize, Buffer, 0, wBufferSize)
                Array.Copy(VSTInputObj.Buffer, VSTOutputChannel * wBufferSize, Buffer, wBufferSize, wBufferSize)
            Else
                ' Copies two consecutive blocks at once; with 4 outputs, channel 1 reads
                ' 512..1535.
                Array.Copy(VSTInputObj.Buffer, VSTOutputChannel * wBufferSize, Buffer, 0, wBufferSize * 2)

            End If
            Return RequestDataResult.Valid
        Else
            If LoopCallCounter = 0 Then
                ' The first call's size is stored so the second call can resume at that offset.
                LoopCallRequestedSamples = RequestedSamples
                If VSTOutputChannel = 0 Then

                    ' A fresh array keeps the copies below from writing into VSTInputObj.Buffer,
                    ' which the non-loop path may have made Buffer refer to.
                    ReDim Buffer(wBufferSize * 2)
                    Array.Copy(VSTInputObj.Buffer, VSTOutputChannel * wBufferSize, Buffer, 0, RequestedSamples)
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel + 1) * wBufferSize, Buffer, RequestedSamples, RequestedSamples)

                ElseIf VSTOutputChannel + 1 >= VSTInputObj.Info.numOutputs Then
                    Array.Copy(VSTInputObj.Buffer, VSTOutputChannel * wBufferSize, Buffer, 0, RequestedSamples)
                    Array.Copy(VSTInputObj.Buffer, VSTOutputChannel * wBufferSize, Buffer, RequestedSamples, RequestedSamples)
                Else
                    Array.Copy(VSTInputObj.Buffer, VSTOutputChannel * wBufferSize, Buffer, 0, RequestedSamples)
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel + 1) * wBufferSize, Buffer, RequestedSamples, RequestedSamples)
                End If
                Return RequestDataResult.Valid
            ElseIf LoopCallCounter = 1 Then
                If VSTOutputChannel = 0 Then

                    ReDim Buffer(wBufferSize * 2)
                    ' Example: a first call of 300 samples and a second of 212 with wBufferSize
                    ' 512 read the right channel from 812 to 1023.
                    Array.Copy(VSTInputObj.Buffer, VSTOutputChannel * wBufferSize + LoopCallRequestedSamples, Buffer, 0, RequestedSamples)
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel + 1) * wBufferSize + LoopCallRequestedSamples, Buffer, RequestedSamples, RequestedSamples)

                ElseIf VSTOutputChannel + 1 >= VSTInputObj.Info.numOutputs Then
                    Array.Copy(VSTInputObj.Buffer, VSTOutputChannel * wBufferSize + LoopCallRequestedSamples, Buffer, 0, RequestedSamples)
                    Array.Copy(VSTInputObj.Buffer, VSTOutputChannel * wBufferSize + LoopCallRequestedSamples, Buffer, RequestedSamples, RequestedSamples)
                Else
                    Array.Copy(VSTInputObj.Buffer, VSTOutputChannel * wBufferSize + LoopCallRequestedSamples, Buffer, 0, RequestedSamples)
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel + 1) * wBufferSize + LoopCallRequestedSamples, Buffer, RequestedSamples, RequestedSamples)
                End If
                Return RequestDataResult.Valid
            Else
                ' Only counter values 0 and 1 are served; any other value throws.
                Throw New Exception("VSTInstrumentConnector::RequestData" & vbNewLine & "Invalid LoopCallCounter")
            End If
        End If
    End Function
    Public Sub New()
        ObjectID = AE.IDCounter
        wIsConnector = True
        DataInfo.BitsPerSamples = 32
        DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        ' The sample rate is taken from AE once, at construction.
        DataInfo.SampleRate = AE.SampleRate
        TotalChannels = 2
    End Sub
End Class
