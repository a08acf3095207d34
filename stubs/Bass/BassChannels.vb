' Stand-in for bass.dll (see BassModule.vb): the channels behind the handles. A file channel decodes
' a WAV file through NAudio; a push channel queues the bytes put into it; a record channel delivers
' the silence of the stand-in input device at the real rate. Data read from a channel that carries
' an encoder (BassEnc.vb) is written to the encoder's file.
Imports NAudio.Wave

Namespace AudioEngine.Bass

    Friend MustInherit Class BassChannel
        Public Handle As Integer
        Public Device As Integer
        Public Freq As Integer
        Public Chans As Integer
        ''' <summary>4 for float samples, 2 for 16-bit samples.</summary>
        Public SampleBytes As Integer
        Public Volume As Single = 1.0F
        Public Encoder As ChannelEncoder
        Public ReadOnly SyncRoot As New Object

        Public ReadOnly Property IsFloat() As Boolean
            Get
                Return SampleBytes = 4
            End Get
        End Property

        Public ReadOnly Property FrameBytes() As Integer
            Get
                Return SampleBytes * Chans
            End Get
        End Property

        Protected Sub New(ByVal device As Integer, ByVal freq As Integer, ByVal chans As Integer, ByVal float As Boolean)
            Me.Device = device
            Me.Freq = freq
            Me.Chans = chans
            Me.SampleBytes = If(float, 4, 2)
        End Sub

        ''' <summary>Bytes waiting to be played or read.</summary>
        Public MustOverride Function Available() As Integer
        ''' <summary>Length in bytes, or -1 where the channel has none.</summary>
        Public Overridable ReadOnly Property Length() As Long
            Get
                Return -1
            End Get
        End Property
        Public MustOverride ReadOnly Property Position() As Long
        Public Overridable Function Seek(ByVal pos As Long) As Boolean
            Return False
        End Function
        ''' <summary>Fills data with up to count bytes and returns how many; -1 once a decoding stream has ended.</summary>
        Protected MustOverride Function ReadData(ByVal data As Byte(), ByVal count As Integer) As Integer

        Public Function Read(ByVal data As Byte(), ByVal count As Integer) As Integer
            Dim n As Integer
            SyncLock SyncRoot
                n = ReadData(data, count)
                If n > 0 AndAlso Encoder IsNot Nothing Then Encoder.Write(data, n)
            End SyncLock
            If n < 0 Then BassModule.SetError(BassModule.Error_Enum.BASS_ERROR_ENDED)
            Return n
        End Function

        Public Overridable Sub Free()
            If Encoder IsNot Nothing Then Encoder.Close()
        End Sub
    End Class

    ''' <summary>A decoding stream of a WAV file, giving float or 16-bit interleaved samples.</summary>
    Friend Class FileChannel
        Inherits BassChannel

        Private ReadOnly Reader As WaveFileReader
        Private ReadOnly Samples As ISampleProvider
        Private ReadOnly TotalFrames As Long
        Private CurFrame As Long
        Private FloatBuffer As Single() = New Single(-1) {}

        Public Sub New(ByVal device As Integer, ByVal reader As WaveFileReader, ByVal float As Boolean)
            MyBase.New(device, reader.WaveFormat.SampleRate, reader.WaveFormat.Channels, float)
            Me.Reader = reader
            Me.Samples = reader.ToSampleProvider()
            TotalFrames = reader.Length \ reader.WaveFormat.BlockAlign
        End Sub

        ''' <summary>The text items of the file's LIST/INFO chunk (INAM, IART, ...), for the tags stand-in.</summary>
        Public Function InfoTags() As Dictionary(Of String, String)
            Dim tags As New Dictionary(Of String, String)
            SyncLock SyncRoot
                For Each chunk As RiffChunk In Reader.ExtraChunks
                    If chunk.IdentifierAsString <> "LIST" Then Continue For
                    Dim data As Byte() = Reader.GetChunkData(chunk)
                    If data.Length < 4 OrElse Text.Encoding.ASCII.GetString(data, 0, 4) <> "INFO" Then Continue For
                    Dim p As Integer = 4
                    While p + 8 <= data.Length
                        Dim size As Integer = BitConverter.ToInt32(data, p + 4)
                        If size < 0 OrElse p + 8 + size > data.Length Then Exit While
                        tags(Text.Encoding.ASCII.GetString(data, p, 4)) = Text.Encoding.Default.GetString(data, p + 8, size).TrimEnd(ChrW(0))
                        p += 8 + size + (size And 1)
                    End While
                Next
            End SyncLock
            Return tags
        End Function

        Public Overrides Function Available() As Integer
            Return 0
        End Function

        Public Overrides ReadOnly Property Length() As Long
            Get
                Return TotalFrames * FrameBytes
            End Get
        End Property

        Public Overrides ReadOnly Property Position() As Long
            Get
                Return CurFrame * FrameBytes
            End Get
        End Property

        Public Overrides Function Seek(ByVal pos As Long) As Boolean
            If pos < 0 OrElse pos > Length Then Return False
            SyncLock SyncRoot
                CurFrame = pos \ FrameBytes
                Reader.Position = CurFrame * Reader.WaveFormat.BlockAlign
            End SyncLock
            Return True
        End Function

        Protected Overrides Function ReadData(ByVal data As Byte(), ByVal count As Integer) As Integer
            Dim frames As Long = Math.Min(count \ FrameBytes, TotalFrames - CurFrame)
            If frames <= 0 Then Return -1
            Dim n As Integer = CInt(frames) * Chans
            If FloatBuffer.Length < n Then FloatBuffer = New Single(n - 1) {}
            Dim got As Integer = 0
            Do While got < n
                Dim r As Integer = Samples.Read(FloatBuffer, got, n - got)
                If r <= 0 Then Exit Do
                got += r
            Loop
            got -= got Mod Chans
            If got = 0 Then Return -1
            If IsFloat Then
                System.Buffer.BlockCopy(FloatBuffer, 0, data, 0, got * 4)
            Else
                For i As Integer = 0 To got - 1
                    Dim v As Integer = CInt(Math.Round(FloatBuffer(i) * 32768.0F))
                    If v > Short.MaxValue Then v = Short.MaxValue
                    If v < Short.MinValue Then v = Short.MinValue
                    data(i * 2) = CByte(v And &HFF)
                    data(i * 2 + 1) = CByte((v >> 8) And &HFF)
                Next
            End If
            CurFrame += got \ Chans
            Return got * SampleBytes
        End Function

        Public Overrides Sub Free()
            MyBase.Free()
            Reader.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' A push stream: the bytes put into it wait in a queue. A decoding one hands them back on
    ''' ChannelGetData; a playing one is drained by the stand-in output device.
    ''' </summary>
    Friend Class PushChannel
        Inherits BassChannel

        Public ReadOnly Decode As Boolean
        Private ReadOnly Queue As New Queue(Of Byte())
        Private HeadOffset As Integer
        Private Queued As Integer
        Private Taken As Long
        ''' <summary>Fraction of a frame the device owes from its last period.</summary>
        Public DueFrames As Double

        Public Sub New(ByVal device As Integer, ByVal freq As Integer, ByVal chans As Integer, ByVal float As Boolean, ByVal decode As Boolean)
            MyBase.New(device, freq, chans, float)
            Me.Decode = decode
        End Sub

        ''' <summary>Bytes held in the device's playback buffer (BASS_CONFIG_BUFFER long), or all queued bytes when decoding.</summary>
        Public Overrides Function Available() As Integer
            SyncLock SyncRoot
                If Decode Then Return Queued
                Dim bufferBytes As Long = CLng(BassModule.BASS_GetConfig(BassModule.BASS_ConfigValue.BASS_CONFIG_BUFFER)) * Freq \ 1000 * FrameBytes
                Return CInt(Math.Min(Queued, bufferBytes))
            End SyncLock
        End Function

        Public Overrides ReadOnly Property Position() As Long
            Get
                Return Taken
            End Get
        End Property

        ''' <summary>Appends count bytes and returns the bytes queued beyond the playback buffer.</summary>
        Public Function Put(ByVal data As Byte(), ByVal count As Integer) As Integer
            SyncLock SyncRoot
                If count > 0 Then
                    Queue.Enqueue(data)
                    Queued += count
                End If
                BassModule.SetError(BassModule.Error_Enum.BASS_OK)
                If Decode Then Return Queued
                Return Queued - Available()
            End SyncLock
        End Function

        Public Sub Clear()
            SyncLock SyncRoot
                Queue.Clear()
                HeadOffset = 0
                Queued = 0
                DueFrames = 0
            End SyncLock
        End Sub

        Protected Overrides Function ReadData(ByVal data As Byte(), ByVal count As Integer) As Integer
            Dim n As Integer = 0
            Do While n < count AndAlso Queue.Count > 0
                Dim head As Byte() = Queue.Peek()
                Dim k As Integer = Math.Min(count - n, head.Length - HeadOffset)
                System.Buffer.BlockCopy(head, HeadOffset, data, n, k)
                n += k
                HeadOffset += k
                If HeadOffset = head.Length Then
                    Queue.Dequeue()
                    HeadOffset = 0
                End If
            Loop
            Queued -= n
            Taken += n
            Return n
        End Function
    End Class

    ''' <summary>
    ''' A recording channel of the stand-in input device: it delivers silence at the real rate, one
    ''' device period (BassDevice.PeriodMS) at a time from the moment recording starts. As with the
    ''' library, at most two seconds wait unread.
    ''' </summary>
    Friend Class RecordChannel
        Inherits BassChannel

        Private ReadOnly Clock As Stopwatch = Stopwatch.StartNew()
        Private ReadOnly MaxWaitingBytes As Long
        Private Taken As Long
        Private Dropped As Long

        Public Sub New(ByVal device As Integer, ByVal freq As Integer, ByVal chans As Integer, ByVal float As Boolean)
            MyBase.New(device, freq, chans, float)
            MaxWaitingBytes = 2L * freq * FrameBytes
        End Sub

        Public Overrides Function Available() As Integer
            SyncLock SyncRoot
                Dim periods As Long = Clock.ElapsedMilliseconds \ BassDevice.PeriodMS
                Dim recorded As Long = periods * BassDevice.PeriodMS * Freq \ 1000 * FrameBytes
                Dim waiting As Long = recorded - Dropped - Taken
                If waiting > MaxWaitingBytes Then
                    Dropped += waiting - MaxWaitingBytes
                    waiting = MaxWaitingBytes
                End If
                Return CInt(waiting)
            End SyncLock
        End Function

        Public Overrides ReadOnly Property Position() As Long
            Get
                Return Taken
            End Get
        End Property

        Protected Overrides Function ReadData(ByVal data As Byte(), ByVal count As Integer) As Integer
            Dim n As Integer = Math.Min(count, Available())
            n -= n Mod FrameBytes
            Array.Clear(data, 0, n)
            Taken += n
            Return n
        End Function
    End Class

End Namespace
