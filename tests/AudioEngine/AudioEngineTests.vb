Imports AudioEngine

''' <summary>
''' Shared setup of the AudioEngine tests: the engine's one global start on the BASS stand-in,
''' and WAV files written and read the plain RIFF way, apart from the code under test.
''' </summary>
Friend Module EngineTestUtil

    Public Const Rate As Integer = 44100

    ''' <summary>AE.Global_Init runs once per process, as at program start.</summary>
    Public Sub EnsureGlobalInit()
        ' Global_Init runs only while Global_Initialized is still false, so whichever test comes
        ' first does the start and the rest reuse it; a failed start fails the test with
        ' Global_Init_ERRORMSG as its message.
        If Not AE.Global_Initialized Then Assert.True(AE.Global_Init(0), AE.Global_Init_ERRORMSG)
    End Sub

    Public Function TempWav() As String
        ' A random name in the temp folder keeps the files of different tests apart; each test
        ' deletes its files in a Finally block.
        Return Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".wav")
    End Function

    ''' <summary>Writes a stereo 32-bit float WAV whose two channels both carry Signal(frame).</summary>
    Public Sub WriteFloatWav(ByVal FilePath As String, ByVal Frames As Integer, ByVal Signal As Func(Of Long, Single))
        Using w As New BinaryWriter(File.Create(FilePath))
            ' The RIFF size 36 + Frames * 8 counts the 'WAVE' tag (4), the fmt chunk header and
            ' body (8 + 16) and the data chunk header (8), plus 8 bytes per stereo float frame;
            ' two seconds, 88200 frames, give 705636.
            w.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + Frames * 8) : w.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt "))
            ' Format tag 3 is IEEE float; 2 channels at Rate, a byte rate of Rate * 8 and a block
            ' align of 8 match two 4-byte samples per frame.
            w.Write(16) : w.Write(CShort(3)) : w.Write(CShort(2)) : w.Write(Rate) : w.Write(Rate * 8) : w.Write(CShort(8)) : w.Write(CShort(32))
            w.Write(Text.Encoding.ASCII.GetBytes("data")) : w.Write(Frames * 8)
            For f As Long = 0 To Frames - 1
                ' Signal is called once per channel, so it must give the same value for the same
                ' frame.
                w.Write(Signal(f)) : w.Write(Signal(f))
            Next
        End Using
    End Sub

    ''' <summary>Reads the data chunk of a 16-bit WAV as interleaved samples, and its channel count.</summary>
    Public Function ReadPcm16Wav(ByVal FilePath As String, ByRef Channels As Integer) As Short()
        Using r As New BinaryReader(File.OpenRead(FilePath))
            Assert.Equal("RIFF", Text.Encoding.ASCII.GetString(r.ReadBytes(4)))
            ' The RIFF size must equal the file length less the 8 bytes of the RIFF header itself.
            Assert.Equal(r.BaseStream.Length - 8, CLng(r.ReadInt32()))
            Assert.Equal("WAVE", Text.Encoding.ASCII.GetString(r.ReadBytes(4)))
            Do
                ' Chunks other than fmt and data are skipped by their size; the first data chunk
                ' ends the walk, so fmt has to come before it for its checks to run.
                Dim id As String = Text.Encoding.ASCII.GetString(r.ReadBytes(4))
                Dim size As Integer = r.ReadInt32()
                If id = "fmt " Then
                    Dim fmt As Byte() = r.ReadBytes(size)
                    ' Offsets into the fmt body: 0 is the format tag (1, integer PCM), 2 the
                    ' channel count, 4 the sample rate, 14 the bits per sample.
                    Assert.Equal(1, BitConverter.ToInt16(fmt, 0))
                    Channels = BitConverter.ToInt16(fmt, 2)
                    Assert.Equal(Rate, BitConverter.ToInt32(fmt, 4))
                    Assert.Equal(16, BitConverter.ToInt16(fmt, 14))
                ElseIf id = "data" Then
                    Dim data As Byte() = r.ReadBytes(size)
                    Assert.Equal(size, data.Length)
                    ' Two bytes per sample: a 4096-byte data chunk gives 2048 interleaved samples,
                    ' left at even and right at odd indices.
                    Dim samples(size \ 2 - 1) As Short
                    System.Buffer.BlockCopy(data, 0, samples, 0, size)
                    Return samples
                Else
                    r.ReadBytes(size)
                End If
            Loop
        End Using
    End Function

    ''' <summary>An audio clip of FilePath placed on the timeline, as the program adds one.</summary>
    Public Function NewClip(ByVal ID As Long, ByVal FilePath As String, ByVal BeatPos As Double, ByVal StartMS As Double, ByVal EndMS As Double) As WaveEventClass
        Dim ev As New WaveEventClass
        ev.ID = ID : ev.FilePath = FilePath : ev.BeatPos = BeatPos : ev.StartSampleMS = StartMS : ev.EndSampleMS = EndMS
        Return ev
    End Function

    Public Function NewEvents(ByVal Clock As MidiClock, ByVal ParamArray Clips As WaveEventClass()) As AudioEventsData
        Dim events As New AudioEventsData(Rate, Clock)
        ' Clips are added only while the event list is locked.
        events.LockEventList()
        For Each c In Clips
            events.AddEvent(c)
        Next
        events.UnLockEventList()
        Return events
    End Function

End Module

''' <summary>
''' A stereo test signal as an engine input: both planar channel blocks carry Signal(frame).
''' </summary>
Friend Class SignalSource
    Inherits DataFlow_ParentClass

    Private ReadOnly Signal As Func(Of Long, Single)

    Public Sub New(ByVal Signal As Func(Of Long, Single))
        Me.Signal = Signal
        ' Two channels of 32-bit float in separate (planar) blocks at the test rate, so a consumer
        ' reads channel 2 from the second half of Buffer.
        TotalChannels = 2
        DataInfo.BitsPerSamples = 32
        DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        DataInfo.SampleRate = EngineTestUtil.Rate
    End Sub

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        ' Room for both channel blocks: 2 × 1024 = 2048 floats for a 1024-sample request.
        ReDim Buffer(BufferSize_Samples * 2 - 1)
        Return True
    End Function

    Public Overrides Function Start() As Boolean
        Started = True
        Return True
    End Function

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        For i As Integer = 0 To RequestedSamples - 1
            ' Sample i of a request starting at SampleNumber gets Signal(SampleNumber + i) in both
            ' blocks; RequestData(1024, 1024) puts Signal(1024) at indices 0 and 1024.
            Buffer(i) = Signal(SampleNumber + i)
            Buffer(i + RequestedSamples) = Buffer(i)
        Next
        Return RequestDataResult.Valid
    End Function
End Class

Public Class AudioEngineTests

    ''' <summary>
    ''' Samples per request in the tests that pull data themselves.
    ''' </summary>
    Private Const Block As Integer = 1024

    <Fact>
    Public Sub Playback_AdvancesAtTheRealRate_AndReachesTheMainChannel()
        EnsureGlobalInit()
        Dim wav As String = TempWav()
        ' Two seconds of a 440 Hz sine at half level, played as a clip from beat 0 over its full
        ' 2000 ms.
        WriteFloatWav(wav, Rate * 2, Function(f) CSng(0.5 * Math.Sin(2 * Math.PI * 440 * f / Rate)))
        Dim eng As New AE
        eng.RecorderOBJ = New Recorder
        eng.RecorderOBJ.Init(eng)
        Dim input As New AudioEngine.AudioChannel(Rate)
        input.PlugChannel(NewEvents(eng.MidiClock, NewClip(1, wav, 0, 0, 2000)))
        eng.InputChannels.Add(input)
        Dim main As New AudioEngine.AudioChannel(Rate)
        ' The input feeds main and main feeds the output, so a level on main shows that the clip
        ' passed through the chain.
        main.PlugChannel(input)
        eng.MainChannels.Add(main)
        Dim output As New OutputChannel(Rate)
        output.DeviceIDs(0) = AE.ASIOOutputs(0) : output.DeviceIDs(1) = AE.ASIOOutputs(1)
        output.TotalChannels = 2 : output.InputObj = main
        eng.Util_AddOutputChannel(output)
        Try
            Assert.True(eng.Init(AE.EngineRunMode_ENUM.Playback, 0), eng.ErrorString)
            eng.RecorderOBJ.Start()
            Dim clock As Stopwatch = Stopwatch.StartNew()
            Assert.True(eng.Start(), eng.ErrorString)
            Threading.Thread.Sleep(600)
            ' Seconds of position less seconds of wall clock: 30870 samples after 0.6 s have
            ' elapsed give 0.7 - 0.6 = 0.1.
            Dim played As Double = eng.PlaybackSamplePos / Rate - clock.Elapsed.TotalSeconds
            ' The position runs ahead of the device by the queued blocks only, never by seconds.
            Assert.InRange(played, -0.3, 0.6)
            Assert.True(main.AverageLevel_Left > 0)
        Finally
            ' Free and the file delete run even when an assert fails.
            eng.Free()
            File.Delete(wav)
        End Try
    End Sub

    <Fact>
    Public Sub AudioEventsData_PlaysTheClipFromItsFileOffset_WithFadeAndGain()
        EnsureGlobalInit()
        Dim wav As String = TempWav()
        ' Each file frame holds its own index over 100000, so a played value shows which frame it
        ' came from: frame 4410 is 0.0441.
        WriteFloatWav(wav, Rate, Function(f) CSng(f / 100000.0))
        ' One beat is one second at the clock's 60 BPM: the clip starts at timeline sample 44100
        ' and plays the file from 100 ms (frame 4410) for 500 ms at -6 dB (half level, by the engine's
        ' 6 dB per doubling), fading in over 0.1 beat.
        Dim clip As WaveEventClass = NewClip(1, wav, 1, 100, 600)
        clip.Gain = -6
        clip.FadeIN_LengthBeats = 0.1
        Dim clock As New MidiClock(New Object)
        Dim events As AudioEventsData = NewEvents(clock, clip)
        Try
            Assert.True(events.Init(0, Block, Rate, True), events.ErrorString)
            Assert.True(events.Start())
            Dim timeline(2 * Rate - 1) As Single
            ' Whole blocks start at 0, 1024, ... 87040 and fill samples 0 to 88063; the last 136
            ' of the 88200 stay 0, past every checked index.
            For pos As Integer = 0 To timeline.Length - Block Step Block
                events.RequestData(pos, Block)
                ' Only the first channel block is kept; both blocks carry the same signal.
                Array.Copy(events.Buffer, 0, timeline, pos, Block)
            Next
            ' Timeline sample Rate + n plays file frame 4410 + n at half level, scaled by the fade-in
            ' (n / 4410) over its first 4410 samples, and the clip ends after 22050 samples.
            Dim expected As Func(Of Integer, Double) = Function(n) (4410 + n) / 100000.0 * 0.5 * Math.Min(1.0, n / 4410.0)
            Assert.Equal(0.0F, timeline(Rate - 10))
            ' 4600 lies past the fade's end in the block where it ends.
            For Each n As Integer In {0, 100, 2205, 4600, 8820, 22049}
                ' For n = 2205 the fade is half done: (4410 + 2205) / 100000 × 0.5 × 0.5 =
                ' 0.0165375, with ±0.00002 allowed.
                Assert.InRange(timeline(Rate + n), expected(n) - 0.00002, expected(n) + 0.00002)
            Next
            ' 22050 samples is the 500 ms length, so the first sample after the clip is silent.
            Assert.Equal(0.0F, timeline(Rate + 22050))
        Finally
            events.Free(False)
            File.Delete(wav)
        End Try
    End Sub

    <Fact>
    Public Sub FastBounce_WritesTheMixOfTheProject()
        EnsureGlobalInit()
        Dim wav1 As String = TempWav(), wav2 As String = TempWav(), bounce As String = TempWav()
        WriteFloatWav(wav1, Rate, Function(f) CSng(0.4 * Math.Sin(2 * Math.PI * 440 * f / Rate)))
        ' A constant 0.125, so the mix is the sine plus a fixed offset.
        WriteFloatWav(wav2, Rate, Function(f) 0.125F)
        Dim eng As New AE
        Dim main As New AudioEngine.AudioChannel(Rate)
        ' Each file gets its own input channel, and both are plugged into main, which sums them.
        For Each wav In {wav1, wav2}
            Dim input As New AudioEngine.AudioChannel(Rate)
            input.PlugChannel(NewEvents(eng.MidiClock, NewClip(1, wav, 0, 0, 1000)))
            eng.InputChannels.Add(input)
            main.PlugChannel(input)
        Next
        eng.MainChannels.Add(main)
        Dim output As New OutputChannel(Rate)
        output.DeviceIDs(0) = AE.ASIOOutputs(0) : output.DeviceIDs(1) = AE.ASIOOutputs(1)
        output.TotalChannels = 2 : output.InputObj = main
        eng.Util_AddOutputChannel(output)
        eng.FastBounceObj.FilePath = bounce
        ' One second of output, 44100 frames.
        eng.FastBounceObj.TotalSamples = Rate
        Try
            Assert.True(eng.Init(AE.EngineRunMode_ENUM.FastBounce, 0), eng.ErrorString)
            ' As the unregistered program sets it; it silences only after 15 s of output.
            eng.FastBounceObj.SilenceSamples = True
            Assert.True(eng.Start(), eng.ErrorString)
            ' The bounce file is read back only after Stop and Free.
            eng.Stop()
            eng.Free()
            Dim channels As Integer
            Dim samples As Short() = ReadPcm16Wav(bounce, channels)
            Assert.Equal(2, channels)
            Assert.True(samples.Length \ 2 >= Rate)
            For Each f As Integer In {100, 12345, 40000}
                ' The expected 16-bit value of the sum: for f = 100 the sine term is about
                ' -0.0057, so (-0.0057 + 0.125) × 32767 ≈ 3909, with ±3 allowed.
                Dim mix As Double = (0.4 * Math.Sin(2 * Math.PI * 440 * f / Rate) + 0.125) * 32767
                Assert.InRange(samples(2 * f), mix - 3, mix + 3)
                Assert.InRange(samples(2 * f + 1), mix - 3, mix + 3)
            Next
        Finally
            File.Delete(wav1) : File.Delete(wav2) : File.Delete(bounce)
        End Try
    End Sub

    <Fact>
    Public Sub AudioChannel_MixesTheSendsOfTwoChannels()
        Dim aux As New AudioEngine.AudioChannel(Rate)
        ' Two sources reach the channel through InternalConnectors on its Inputs: a constant 0.25
        ' and a ramp of f / 10000.
        aux.Inputs.Add(New InternalConnector(Rate, New SignalSource(Function(f) 0.25F)))
        aux.Inputs.Add(New InternalConnector(Rate, New SignalSource(Function(f) CSng(f / 10000.0))))
        Assert.True(aux.Init(0, Block, Rate, True), aux.ErrorString)
        Assert.True(aux.Start())
        ' The request starts at sample 1024, so index i carries 0.25 + (1024 + i) / 10000; i = 100
        ' gives 0.3624.
        Assert.Equal(DataFlow_ParentClass.RequestDataResult.Valid, aux.RequestData(Block, Block))
        For Each i As Integer In {0, 100, Block - 1}
            Assert.Equal(0.25 + (Block + i) / 10000.0, aux.Buffer(i), 5)
            Assert.Equal(0.25 + (Block + i) / 10000.0, aux.Buffer(Block + i), 5)
        Next
    End Sub

    <Fact>
    Public Sub FileWriter_WavReadsBack_AfterTheRecordingLatency()
        Dim eng As New AE
        Dim rec As New Recorder
        rec.Init(eng)
        ' A ramp that restarts every 20000 frames and stays below 0.5, so each value gives the
        ' frame's place within its period.
        Dim ramp As Func(Of Long, Single) = Function(f) CSng((f Mod 20000) / 40000.0)
        Dim source As New SignalSource(ramp)
        source.Init(0, AE.ASIO_BufferSize, Rate, False)
        source.Start()
        Dim writer As New FileWriter
        writer.TotalChannels = 2
        writer.FilePath = TempWav()
        ' The writer pulls from source through InputObj, at the same buffer size.
        writer.Init(0, AE.ASIO_BufferSize, 0, False)
        writer.InputObj = source
        rec.AddWriter(writer)
        Try
            rec.StartRecording()
            Dim blocks As Integer = 24
            For b As Integer = 0 To blocks - 1
                ' The source fills block b before the writer takes it.
                source.RequestData(b * AE.ASIO_BufferSize, AE.ASIO_BufferSize)
                writer.RequestData(b * AE.ASIO_BufferSize, AE.ASIO_BufferSize)
                ' A disk pass that comes late finds half of the blocks waiting.
                If b = blocks \ 2 Then rec.WriteToDisk()
            Next
            ' After this the file holds every block, including those queued after the mid-run disk
            ' pass, as the length check below requires.
            rec.StopRecording()
            ' The engine's WDM output latency is left out of the file.
            Dim skip As Integer = AE.ASIO_BufferSize * AE_WDM.WDM_BufferMul + CInt(eng.WDM_Latency_MS * Rate / 1000)
            Dim channels As Integer
            Dim samples As Short() = ReadPcm16Wav(writer.FilePath, channels)
            Assert.Equal(2, channels)
            ' The frames in the file are all written frames less skip, two samples each.
            Assert.Equal((blocks * AE.ASIO_BufferSize - skip) * 2, samples.Length)
            For Each f As Integer In {0, 1, 999, samples.Length \ 2 - 1}
                ' File frame f holds source frame skip + f, scaled to 16 bits; the right sample
                ' equals the left.
                Assert.Equal(CShort(ramp(skip + f) * Short.MaxValue), samples(2 * f))
                Assert.Equal(samples(2 * f), samples(2 * f + 1))
            Next
        Finally
            File.Delete(writer.FilePath)
        End Try
    End Sub

    <Fact>
    Public Sub MidiFileImport_ReadsTempoAndNotes_AndMidiEventsDataPlaysThem()
        Dim mid As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".mid")
        ' Format 0, one track, 96 ticks per beat: tempo 500000 us (120 BPM), note 60 on at 0 and off
        ' one beat later.
        Dim track As Byte() = {&H0, &HFF, &H51, &H3, &H7, &HA1, &H20, &H0, &H90, &H3C, &H64, &H60, &H80, &H3C, &H40, &H0, &HFF, &H2F, &H0}
        ' The last header byte takes track.Length; CByte holds it because the track is 19 bytes.
        Dim header As Byte() = {&H4D, &H54, &H68, &H64, 0, 0, 0, 6, 0, 0, 0, 1, 0, &H60, &H4D, &H54, &H72, &H6B, 0, 0, 0, CByte(track.Length)}
        File.WriteAllBytes(mid, header.Concat(track).ToArray())
        Try
            Dim import As New MidiFileImport
            Assert.True(import.ImportFile(mid), import.ErrorString)
            Assert.Equal(120.0, import.Tempo(0).FloatData, 6)
            Dim notes As List(Of MidiEvent) = import.Channels(0)
            Assert.Equal(2, notes.Count)
            Assert.True(notes(0).IsNoteOnEvent)
            Assert.Equal(60, notes(0).Data(1))
            Assert.True(notes(1).IsNoteOffEvent)
            Assert.Equal(1.0, notes(1).BeatN, 6)

            ' As the program puts an imported channel on a MIDI track.
            Dim clock As New MidiClock(New Object)
            clock.BPM = import.Tempo(0).FloatData
            ' The imported channel's event list is played against a clock set to the file's tempo.
            Dim events As New MidiEventsData(import.Channels(0))
            events.MidiClock = clock
            Assert.True(events.Init(0, Block, Rate))
            events.Start()
            ' The first block, samples 0 to 1023, holds only the note-on at sample 0.
            Assert.Equal(MidiDataFlow_ParentClass.RequestDataResult.Valid, events.RequestData(0, Block))
            Assert.Single(events.RawEvents)
            ' Status &H90, key 60 and velocity 100 (&H64 in the file), with a fourth byte of 0.
            Assert.Equal({&H90, 60, 100, 0}, events.RawEvents(0).RawData)
            ' One beat at 120 BPM is sample 22050, inside the block from 21504.
            events.RequestData(21504, Block)
            Assert.Single(events.RawEvents)
            Assert.Equal(&H80, events.RawEvents(0).RawData(0))
            ' Its offset within the block: 22050 - 21504 = 546.
            Assert.Equal(22050 - 21504, events.RawEvents(0).RelativeSamplePos)
        Finally
            File.Delete(mid)
        End Try
    End Sub

    <Fact>
    Public Sub AudioChannel_PanFullyLeft_GivesTheLeftSide3dB_AndSilencesTheRight()
        Dim channel As New AudioEngine.AudioChannel(Rate)
        ' A constant 0.25 in both channel blocks.
        channel.PlugChannel(New SignalSource(Function(f) 0.25F))
        Assert.True(channel.Init(0, Block, Rate, True), channel.ErrorString)
        Assert.True(channel.Start())
        ' +3 dB on the left is a gain of 2 ^ 0.5, by the engine's 6 dB per doubling.
        channel.Pan = -1
        Assert.Equal(DataFlow_ParentClass.RequestDataResult.Valid, channel.RequestData(0, Block))
        ' 0.25 × 1.41421 = 0.35355 on the left, to 4 decimal places.
        Assert.Equal(0.25 * Math.Sqrt(2), channel.Buffer(10), 4)
        ' The right channel's block starts at index Block.
        Assert.Equal(0.0, channel.Buffer(Block + 10), 4)
    End Sub

    <Fact>
    Public Sub Automation_ValueLiesOnTheLineBetweenPoints_AndHoldsAfterTheLast()
        Dim auto As New AutomationClass(1, 2)
        auto.Points.Add(New AutomationClass.AutomationPointClass(4, 1.0, 3))
        auto.Points.Add(New AutomationClass.AutomationPointClass(8, 0.0, 4))
        ' The expected 0.75 at 2 is the midpoint of a line from 0.5 at position 0 to 1.0 at the
        ' point at 4.
        Assert.Equal(0.75, auto.GetValueAtPosition(2), 6)
        Assert.Equal(1.0, auto.GetValueAtPosition(4), 6)
        ' Between the points: 1.0 - (7 - 4) / (8 - 4) = 0.25.
        Assert.Equal(0.25, auto.GetValueAtPosition(7), 6)
        ' Past the last point the value holds at 0.0.
        Assert.Equal(0.0, auto.GetValueAtPosition(20), 6)
    End Sub

    <Fact>
    Public Sub Automation_PanMovesTowardTheNextPoint_AndHoldsAfterTheLast_InTheBounce()
        EnsureGlobalInit()
        Dim wav As String = TempWav(), bounce As String = TempWav()
        WriteFloatWav(wav, Rate, Function(f) 0.125F)
        Dim eng As New AE
        Dim input As New AudioEngine.AudioChannel(Rate)
        input.PlugChannel(NewEvents(eng.MidiClock, NewClip(1, wav, 0, 0, 1000)))
        ' From the centre at beat 0, the pan moves to value 0.25 (pan 0.5) at the point, which lies
        ' where block 20 starts at the clock's 60 BPM.
        Dim last As Integer = 20 * AE.ASIO_BufferSize
        Dim pan As New AutomationClass(1, 2)
        pan.AutomationType = AutomationClass.AutomationType_ENUM.Pan
        ' At 60 BPM one beat is Rate samples, so the point's beat position is last / Rate.
        pan.Points.Add(New AutomationClass.AutomationPointClass(last / Rate, 0.25, 3))
        input.AutomationObjs.Add(pan)
        eng.InputChannels.Add(input)
        Dim main As New AudioEngine.AudioChannel(Rate)
        main.PlugChannel(input)
        eng.MainChannels.Add(main)
        Dim output As New OutputChannel(Rate)
        output.DeviceIDs(0) = AE.ASIOOutputs(0) : output.DeviceIDs(1) = AE.ASIOOutputs(1)
        output.TotalChannels = 2 : output.InputObj = main
        eng.Util_AddOutputChannel(output)
        eng.FastBounceObj.FilePath = bounce
        eng.FastBounceObj.TotalSamples = Rate
        Try
            Assert.True(eng.Init(AE.EngineRunMode_ENUM.FastBounce, 0), eng.ErrorString)
            Assert.True(eng.Start(), eng.ErrorString)
            eng.Stop()
            eng.Free()
            Dim channels As Integer
            Dim samples As Short() = ReadPcm16Wav(bounce, channels)
            ' Pan 0.5 gives gains 0.706 left and 1.224 right (the engine's pan law with its -3 dB
            ' offset); halfway to the point each gain lies halfway from 1.
            Dim full As Double = 0.125 * 32767
            ' The frame halfway from the start to the point.
            Dim half As Integer = last \ 2
            ' The halfway gains are (1 + 0.706) / 2 = 0.853 on the left and (1 + 1.224) / 2 =
            ' 1.112 on the right, applied to a level of 0.125 × 32767 ≈ 4096.
            Assert.InRange(samples(2 * half), full * 0.853 - 3, full * 0.853 + 3)
            Assert.InRange(samples(2 * half + 1), full * 1.112 - 3, full * 1.112 + 3)
            ' At the point, at the end of its block and at twice its position, the gains hold at
            ' the point's value.
            For Each f As Integer In {last, last + AE.ASIO_BufferSize - 1, 2 * last}
                Assert.InRange(samples(2 * f), full * 0.706 - 3, full * 0.706 + 3)
                Assert.InRange(samples(2 * f + 1), full * 1.224 - 3, full * 1.224 + 3)
            Next
        Finally
            File.Delete(wav) : File.Delete(bounce)
        End Try
    End Sub

End Class
