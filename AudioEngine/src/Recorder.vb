Imports System.Threading

Public Class Recorder
    Private Const ChannelMultiplier = 20
    ''' <summary>
    ''' These are starting sizes only. WriteToDisk enlarges the buffers with ReDim when a chunk
    ''' needs more room.
    ''' </summary>
    Public DataBuffer(AE.ASIO_BufferSize * ChannelMultiplier) As Byte
    Private FloatBuffer(AE.ASIO_BufferSize * ChannelMultiplier) As Single
    Private ShortBuffer(AE.ASIO_BufferSize * ChannelMultiplier) As Short
    Public FileWriters As List(Of FileWriter) = New List(Of FileWriter)

    Private wChannelsRecording As Boolean
    Public ReadOnly Property ChannelsRecording As Boolean
        Get
            Return wChannelsRecording
        End Get
    End Property

    Private BufferSizeInBlocks As Integer 'number of sample blocks in buffer (1 block = Bits * Channels * SampleRate)
    Private BlockSizeBytes As Integer
    Private CurrentBufferSize As Integer
    Private Recording As Boolean

    Private EndThread As Boolean
    Private threadLock As Object = New Object
    Private wThread As Thread 'thread used for writing recorded data to disk

    Private dbg_WriteCounter As Integer
    Private dbg_ReadCounter As Integer
    Private wLatencySamples As Integer

    Private Sub ThreadPROC()
        ' Polls every 2 ms until Stop sets EndThread.
        Do While EndThread = False
            ' StopRecording writes under the same lock, so two passes never share the buffers.
            SyncLock threadLock
                If Recording Then WriteToDisk()
            End SyncLock
            Thread.Sleep(2)
        Loop
    End Sub

    Public Function GetFileWriter(ByVal ID As Integer) As FileWriter
        For Each fwriter In FileWriters
            If fwriter.RecorderID = ID Then Return fwriter
        Next
        Return Nothing
    End Function

    Public Sub WriteToDisk()
        Dim idx As Integer
        Dim SamplesAvailable As Integer
        Dim fwriterBufferIndex As Integer
        Dim b As Integer
        Dim BytesToWrite As Integer

        For Each fwriter In FileWriters
            ' The buffer index and its sample count are read, and the buffer switched, under the
            ' writer's lock. The copy below uses the index captured before the switch.
            SyncLock fwriter.ThreadLock
                fwriterBufferIndex = fwriter.WriteBufferIndex
                SamplesAvailable = fwriter(fwriterBufferIndex)


                ' Data is written only in chunks of at least three engine buffers. A smaller count
                ' ends the whole pass, including writers later in the list.
                If SamplesAvailable < AE.ASIO_BufferSize * 3 Then Exit Sub
                fwriter.ChangeWriteBuffer()
            End SyncLock


            If FloatBuffer.Count <= SamplesAvailable * fwriter.TotalChannels Then ReDim FloatBuffer((SamplesAvailable + AE.ASIO_BufferSize) * fwriter.TotalChannels)
            If fwriter.TotalChannels = 1 Then
                If fwriterBufferIndex = 0 Then
                    Array.Copy(fwriter.DataBuffer_1_L, FloatBuffer, SamplesAvailable)
                Else
                    Array.Copy(fwriter.DataBuffer_2_L, FloatBuffer, SamplesAvailable)
                End If
            Else
                If fwriterBufferIndex = 0 Then
                    InterleaveData(fwriter.DataBuffer_1_L, fwriter.DataBuffer_1_R, FloatBuffer, SamplesAvailable)
                Else
                    InterleaveData(fwriter.DataBuffer_2_L, fwriter.DataBuffer_2_R, FloatBuffer, SamplesAvailable)
                End If
            End If

            If fwriter.BytesPerSample = 2 Then
                If ShortBuffer.Count < SamplesAvailable * fwriter.TotalChannels Then ReDim ShortBuffer(SamplesAvailable * fwriter.TotalChannels + 2)
                utilConvertFloatBufferToShort(FloatBuffer, ShortBuffer, SamplesAvailable * fwriter.TotalChannels)
            End If

            ' For example, 1024 samples of 16-bit stereo is 1024 * 2 * 2 = 4096 bytes.
            BytesToWrite = SamplesAvailable * fwriter.TotalChannels * fwriter.BytesPerSample

            If DataBuffer.Count < BytesToWrite Then ReDim DataBuffer(BytesToWrite + 2)

            If fwriter.BytesPerSample = 2 Then
                Buffer.BlockCopy(ShortBuffer, 0, DataBuffer, 0, BytesToWrite)
            ElseIf fwriter.BytesPerSample = 4 Then
                Buffer.BlockCopy(FloatBuffer, 0, DataBuffer, 0, BytesToWrite)
            End If

            ' While the latency skip covers the whole chunk, the chunk is dropped and only the
            ' skip is counted down.
            If BytesToWrite <= fwriter.BytesToSkip Then
                fwriter.BytesToSkip -= BytesToWrite
            Else
                If fwriter.BytesToSkip > 0 Then
                    b = 0
                    ' Shifts the bytes after the skip to the start of DataBuffer, so the write
                    ' below begins at offset 0.
                    For idx = fwriter.BytesToSkip To BytesToWrite - 1
                        DataBuffer(b) = DataBuffer(idx)
                        b += 1
                    Next
                    BytesToWrite -= fwriter.BytesToSkip
                    fwriter.BytesToSkip = 0
                    fwriter.TotalBytesWritten += BytesToWrite
                    fwriter.FileStream.Write(DataBuffer, 0, BytesToWrite)
                Else
                    fwriter.FileStream.Write(DataBuffer, 0, BytesToWrite)
                    fwriter.TotalBytesWritten += BytesToWrite
                End If
            End If
        Next
    End Sub

    Private Sub utilConvertFloatBufferToShort(ByRef InputBuffer() As Single, ByRef OutputBuffer() As Short, ByVal TotalSamples As Integer)
        For i = 0 To TotalSamples
            Dim Sample As Single
            Sample = InputBuffer(i)
            If Sample > 1.0 Then
                Sample = 1.0
            ElseIf Sample < -1.0 Then
                Sample = -1.0
            End If
            If Double.IsInfinity(Sample) Then
                Sample = 0
            End If
            ' Scales by 32767. For example, 0.5 gives 16383.5, which CShort rounds to 16384.
            OutputBuffer(i) = CShort(Sample * Short.MaxValue)
        Next
    End Sub

    Private Sub InterleaveData(ByRef LeftChn() As Single, ByRef RightChn() As Single, ByRef Output() As Single, ByVal RequestedSamples As Integer)
        Dim OutputIndex As Integer
        For i = 0 To RequestedSamples - 1
            ' Output holds L,R pairs, so it needs room for twice RequestedSamples values.
            OutputIndex = i * 2
            Output(OutputIndex) = LeftChn(i)
            Output(OutputIndex + 1) = RightChn(i)
        Next
    End Sub

    Public Function Init(ByVal AudioEngine As AE) As Boolean
        Recording = False

        Dim total_input_channels As Integer = 0
        For Each chn In AudioEngine.InputChannels
            If chn.HasLiveInput Then total_input_channels += chn.TotalChannels
        Next
        wChannelsRecording = total_input_channels > 0

        wThread = New Thread(AddressOf ThreadPROC)
        wThread.Priority = ThreadPriority.Normal
        EndThread = False


        If AE.DriverMode = AE.DriverMode_Enum.WDM Then
            Dim audioengineWDM_buffer As Integer = AE.ASIO_BufferSize * AE_WDM.WDM_BufferMul
            ' For example, 20 ms at 44100 Hz is 882 samples.
            Dim latency_samples As Integer = CInt(AudioEngine.WDM_Latency_MS * AE.SampleRate / 1000)
            wLatencySamples = audioengineWDM_buffer + latency_samples
        Else
            wLatencySamples = AE.ASIO_BufferSize
        End If

        Return True
    End Function

    Public Sub Free()

    End Sub

    Public Sub Start()
        wThread.Start()
    End Sub

    Public Sub [Stop]()
        EndThread = True
        If wThread IsNot Nothing Then
            ' Waits at most one second for the thread to finish its current pass.
            wThread.Join(1000)
            wThread = Nothing
        End If
        RemoveAllWriters()
    End Sub

    Public Sub StartRecording()
        'when recording starts, adjust the BytesToSkip on the FileWriters.
        Dim BytesPerFrame As Integer
        For Each fwriter In FileWriters
            BytesPerFrame = fwriter.BytesPerSample * fwriter.TotalChannels
            ' Rounds the skip down to whole frames, so writing always resumes on a frame boundary.
            ' For example, 10.5 samples of latency at 4 bytes per frame is 42 bytes, and 42 \ 4 *
            ' 4 gives 40.
            fwriter.BytesToSkip = CInt((CLng((wLatencySamples + fwriter.InputDeviceLatencyMS * AE.SampleRate / 1000) * BytesPerFrame) \ BytesPerFrame) * BytesPerFrame)
            fwriter.Start()
            fwriter.Enabled = True
        Next
        Recording = True
    End Sub

    Public Sub StopRecording()
        Recording = False

        For Each fwriter In FileWriters
            fwriter.Enabled = False
        Next

        ' Recording is cleared first so the background loop starts no new pass. This call waits
        ' for a pass in progress to finish, then makes one more pass before the writers stop.
        SyncLock threadLock
            WriteToDisk()
        End SyncLock

        For Each fwriter In FileWriters
            fwriter.Stop()
        Next
    End Sub

    Public Sub RequestDataFromWriters(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer)
        For Each fwriter In FileWriters
            fwriter.RequestData(SampleNumber, RequestedSamples)
        Next
    End Sub

    Public Sub AddWriter(ByVal obj As FileWriter)
        FileWriters.Add(obj)
        ' The ID equals the writer's list index, which GetFileWriter looks up.
        obj.RecorderID = FileWriters.Count - 1
        obj.RecorderObj = Me
    End Sub


    Public Sub RemoveAllWriters()
        For Each fwriter In FileWriters
            fwriter.Stop()
        Next
        FileWriters.Clear()
    End Sub

End Class
