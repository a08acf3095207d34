' Brings hardware input into the data-flow graph as two separate (planar) 32-bit float channels,
' copied from the per-device buffers in DeviceIDs(i).AsioInputOBJ. Init sizes this object's buffer
' and each device buffer, but only under the ASIO or WDM driver modes. Enabling asks the host
' through MessageToHost and, if allowed, Requests every device's counter; disabling, including
' through a permanent Free, Releases them. While disabled, requests report ChannelDisabled and see
' a buffer that was zeroed once.
Imports CoreAudioApi
Public Class DeviceInput
    Inherits DataFlow_ParentClass
    ''' <summary>
    ''' Two slots, indices 0 and 1; the loops below walk them up to TotalDevices - 1.
    ''' </summary>
    Public DeviceIDs(1) As DeviceID
    Private wTotalDevices As Integer = 1
    Public MessageToHost As AE.Delegate_MessageToHost
    Private wEnabled As Boolean = False
    Private bufferIsEmpty As Boolean
    Public Property Enabled() As Boolean
        Get
            Enabled = wEnabled
        End Get
        Set(ByVal Value As Boolean)
            Dim i As Integer

            ' With no host callback, or when the host answers False to CanEnableInput, nothing is
            ' requested and the input stays disabled.
            If Value = True Then
                If MessageToHost IsNot Nothing Then
                    If MessageToHost(AE.MessageToHostENUM.CanEnableInput) Then
                        For i = 0 To wTotalDevices - 1
                            Me.DeviceIDs(i).AsioInputOBJ.Request()
                        Next
                        wEnabled = Value
                    End If
                End If
            Else
                ' Each device counter is released; the counter itself never drops below zero.
                For i = 0 To wTotalDevices - 1
                    Me.DeviceIDs(i).AsioInputOBJ.Release()
                Next
                wEnabled = Value
            End If

        End Set
    End Property
    Public Property TotalDevices() As Integer
        Get
            Return wTotalDevices
        End Get
        Set(ByVal value As Integer)
            ' The device count can only change before Started is set.
            If Started = True Then Throw New Exception("DeviceInput::TotalDevices - Device already started")
            wTotalDevices = value

        End Set
    End Property
    Private wBufferSize As Integer
    Private wInputLatency As Integer
    Public ReadOnly Property InputLatency() As Integer
        Get
            Return wInputLatency
        End Get
    End Property
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        If TemporaryRelease = False Then
            ' Only a permanent release disables the input and so releases the device counters;
            ' Free then returns its default False.
            If wEnabled Then Enabled = False
        End If
    End Function
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        Dim i As Integer
        ' Planar layout: the left block starts at 0 and the right block at BufferSize_Samples.
        ' ReDim's upper bound leaves one spare element.
        ReDim Buffer((BufferSize_Samples * TotalChannels))
        bufferIsEmpty = True
        wBufferSize = BufferSize_Samples
        ' -1 never matches a sample number, so the first request always copies.
        Me.LastRequestedSample = -1
        ' In any other driver mode the function ends without a Return and yields False.
        If AE.DriverMode = AE.DriverMode_Enum.ASIO OrElse AE.DriverMode = AE.DriverMode_Enum.WDM Then

            For i = 0 To wTotalDevices - 1
                Me.DeviceIDs(i).AsioInputOBJ.Init(wBufferSize)
            Next
            Return True
        End If
    End Function

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        If wEnabled = False Then
            ' bufferIsEmpty makes the clear happen once after disabling, not on every block.
            If bufferIsEmpty Then
                Return RequestDataResult.ChannelDisabled

            Else
                Array.Clear(Buffer, 0, Buffer.Count)
                bufferIsEmpty = True
                Return RequestDataResult.ChannelDisabled

            End If

        End If
        ' Copies once per SampleNumber; a repeated request for the same position keeps the current
        ' buffer.
        If (AE.DriverMode = AE.DriverMode_Enum.ASIO Or AE.DriverMode = AE.DriverMode_Enum.WDM) _
            AndAlso LastRequestedSample <> SampleNumber Then
            ' One device feeds the left block and, for stereo, is duplicated into the right one.
            ' With 256 requested samples, elements 0–255 and 256–511 both get device 0's first 256
            ' values.
            If wTotalDevices = 1 Then
                Array.Copy(Me.DeviceIDs(0).AsioInputOBJ.Buffer, Buffer, RequestedSamples)
                If Me.TotalChannels = 2 Then Array.Copy(Me.DeviceIDs(0).AsioInputOBJ.Buffer, 0, Buffer, RequestedSamples, RequestedSamples)
            ElseIf wTotalDevices = 2 Then
                Array.Copy(Me.DeviceIDs(0).AsioInputOBJ.Buffer, Buffer, RequestedSamples)
                Array.Copy(Me.DeviceIDs(1).AsioInputOBJ.Buffer, 0, Buffer, RequestedSamples, RequestedSamples)
            End If
            LastRequestedSample = SampleNumber
        End If
        bufferIsEmpty = False
        Return RequestDataResult.Valid
    End Function
    Sub New(ByVal SampleRate As Integer)
        With DataInfo
            .BitsPerSamples = 32
            .DataMode = DataInfo_Struct.DataMode_Enum.Separate
            .Mode = DataInfo_Struct.Channel_Mode_ENUM.HardwareInput
            .SampleDataMode = SampleDataMode_Enum.Float
            .SampleRate = SampleRate
            Me.TotalChannels = 2
        End With
        ObjectType = AudioDataFlow_ObjEnum.HardwareInput
    End Sub
End Class
