Imports System.Text
Imports VideoTools

''' <summary>
''' VideoTools' two jobs through its forms as mainModule shows them (LoadParameters, then ShowDialog
''' with the options that start and close them), on small AVI, WAV and BMP files that each test
''' writes: extract (snapshots and sound) and encode (picture plus sound into a video).
''' </summary>
Public Class VideoToolsTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own randomly named temp folder, so snapshots, sound files and outputs
    ''' from one test never show up in another's Snaps() or file checks.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    ''' <summary>
    ''' The folder must exist before WriteAvi, WriteWav or the forms write into it.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>
    ''' The recursive delete removes everything written during the test, including the forms'
    ''' outputs.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

#Region "Test files"
    ''' <summary>
    ''' Writes an uncompressed AVI: Frames RGB24 frames of 8x6 pixels, FrameSecs apart, and the sound
    ''' (Bits-bit PCM of Channels channels at 8000 Hz) split over the frames. TopDown stores the same
    ''' pictures top-down (a negative height, the rows in reverse).
    ''' </summary>
    Private Function WriteAvi(ByVal Name As String, ByVal Frames As Integer, ByVal FrameSecs As Double, ByVal Bits As Short, ByVal Sound As Byte(), Optional ByVal TopDown As Boolean = False, Optional ByVal Channels As Short = 2) As String
        ' Bytes per sample frame: 2 channels of 16 bits give 4, 6 channels of 16 bits give 12, and
        ' 2 channels of 24 bits give 6.
        Dim file As String = Path.Combine(Folder, Name)
        Dim blockAlign As Short = CShort(Channels * Bits \ 8)
        Dim ms As New MemoryStream
        Dim w As New BinaryWriter(ms)
        ' A RIFF chunk is its id, its unpadded length, then the data, plus one zero pad byte when
        ' the length is odd so the next chunk starts on an even offset.
        Dim chunk = Sub(id As String, data As Byte())
                        w.Write(Encoding.ASCII.GetBytes(id)) : w.Write(data.Length) : w.Write(data)
                        If data.Length Mod 2 = 1 Then w.Write(CByte(0))
                    End Sub
        ' Writes a zero size first, runs the body, then seeks back and patches the size to cover
        ' the type and body (endPos - sizePos - 4), then returns to the end so later writes
        ' append.
        Dim list = Sub(type As String, body As Action)
                       w.Write(Encoding.ASCII.GetBytes("LIST"))
                       Dim sizePos As Long = ms.Position
                       w.Write(0) : w.Write(Encoding.ASCII.GetBytes(type))
                       body()
                       Dim endPos As Long = ms.Position
                       ms.Position = sizePos : w.Write(CInt(endPos - sizePos - 4)) : ms.Position = endPos
                   End Sub
        ' Builds a 56-byte stream header: type, 16 zero bytes, scale at offset 20, rate at 24,
        ' then 28 zeros. The rate divided by the scale is units per second, so a video scale of
        ' 500 at rate 1000 gives 2 frames/s.
        Dim strh = Function(type As String, scale As Integer, rate As Integer) As Byte()
                       Dim b As New MemoryStream
                       Dim bw As New BinaryWriter(b)
                       bw.Write(Encoding.ASCII.GetBytes(type)) : bw.Write(New Byte(15) {}) : bw.Write(scale) : bw.Write(rate)
                       bw.Write(New Byte(27) {})
                       Return b.ToArray()
                   End Function
        ' The RIFF size is a placeholder until the whole file is built; it is patched at the end.
        w.Write(Encoding.ASCII.GetBytes("RIFF")) : w.Write(0) : w.Write(Encoding.ASCII.GetBytes("AVI "))
        list("hdrl", Sub()
                         ' The main AVI header is left all zero; only the stream headers carry
                         ' rates and formats.
                         chunk("avih", New Byte(55) {})
                         ' With Frames = 0 the file has only the sound stream, which then becomes
                         ' stream 0.
                         If Frames > 0 Then
                             list("strl", Sub()
                                              chunk("strh", strh("vids", CInt(FrameSecs * 1000), 1000))
                                              Dim bih As New MemoryStream
                                              Dim bb As New BinaryWriter(bih)
                                              ' BITMAPINFOHEADER: size 40, width 8, height 6 or -6
                                              ' (negative marks top-down rows), 1 plane, 24 bits,
                                              ' then 24 zero bytes for uncompressed RGB and the
                                              ' remaining fields.
                                              bb.Write(40) : bb.Write(8) : bb.Write(If(TopDown, -6, 6)) : bb.Write(1S) : bb.Write(24S) : bb.Write(New Byte(23) {})
                                              chunk("strf", bih.ToArray())
                                          End Sub)
                         End If
                         list("strl", Sub()
                                          chunk("strh", strh("auds", blockAlign, 8000 * blockAlign))
                                          Dim wfx As New MemoryStream
                                          Dim wb As New BinaryWriter(wfx)
                                          ' A 16-byte PCM WAVEFORMAT (tag 1, channels, 8000 Hz,
                                          ' bytes per second, block align, bits) with no cbSize
                                          ' field.
                                          wb.Write(1S) : wb.Write(Channels) : wb.Write(8000) : wb.Write(8000 * blockAlign) : wb.Write(blockAlign) : wb.Write(Bits)
                                          chunk("strf", wfx.ToArray())
                                      End Sub)
                     End Sub)
        list("movi", Sub()
                         ' With no frames, all the sound goes into a single chunk.
                         Dim parts As Integer = Math.Max(1, Frames)
                         ' Sound per frame is rounded down to whole sample frames. For example,
                         ' 160000 bytes / 4 = 40000 sample frames / 10 parts = 4000, times 4 gives
                         ' 16000 bytes.
                         Dim per As Integer = (Sound.Length \ blockAlign \ parts) * blockAlign
                         For i As Integer = 0 To parts - 1
                             If Frames > 0 Then
                                 ' 8 pixels x 3 bytes = 24 bytes per row, already a multiple of 4,
                                 ' so the 6 rows need no padding.
                                 Dim frame(24 * 6 - 1) As Byte
                                 ' Byte values shift by 40 per frame so each frame differs. For
                                 ' TopDown, byte p of bottom-up row p\24 goes to row 5 - p\24 in
                                 ' the same column, so both layouts decode to the same picture.
                                 For p As Integer = 0 To frame.Length - 1 : frame(If(TopDown, (5 - p \ 24) * 24 + p Mod 24, p)) = CByte((p * 5 + i * 40) Mod 256) : Next
                                 chunk("00db", frame)
                             End If
                             ' The last part takes whatever remains, so no sound bytes are lost
                             ' when the sizes do not divide evenly.
                             Dim size As Integer = If(i = parts - 1, Sound.Length - per * i, per)
                             ' The chunk ids name the stream number: video is stream 0 (00db) when
                             ' present, which makes sound stream 1 (01wb); otherwise sound is
                             ' stream 0 (00wb).
                             chunk(If(Frames > 0, "01wb", "00wb"), Sound.Skip(per * i).Take(size).ToArray())
                         Next
                     End Sub)
        ' The RIFF size excludes the 8 bytes of the "RIFF" id and the size field itself.
        ms.Position = 4 : w.Write(CInt(ms.Length - 8))
        IO.File.WriteAllBytes(file, ms.ToArray())
        Return file
    End Function

    ''' <summary>
    ''' A sine with a period of about 62.8 samples and an amplitude of 8000, plus i Mod 7 so the
    ''' values are not a pure symmetric wave; it stays well inside Short. Callers interleave
    ''' channels by count, for example Tone(2 * 8000 * 5) is 5 s of stereo at 8000 Hz.
    ''' </summary>
    Private Shared Function Tone(ByVal Samples As Integer) As Short()
        Return Enumerable.Range(0, Samples).Select(Function(i) CShort(Math.Sin(i / 10.0) * 8000 + (i Mod 7))).ToArray()
    End Function

    ''' <summary>
    ''' BlockCopy copies the Shorts' raw memory, which is little-endian on x86 and x64, matching the
    ''' byte order of RIFF files.
    ''' </summary>
    Private Shared Function ToBytes(ByVal Samples As Short()) As Byte()
        Dim b(Samples.Length * 2 - 1) As Byte
        Buffer.BlockCopy(Samples, 0, b, 0, b.Length)
        Return b
    End Function

    ''' <summary>
    ''' Always a 44-byte header of 16-bit PCM; only the rate and channel count vary.
    ''' </summary>
    Private Function WriteWav(ByVal Name As String, ByVal Rate As Integer, ByVal Channels As Short, ByVal Sound As Byte()) As String
        Dim wav As String = Path.Combine(Folder, Name)
        Using w As New BinaryWriter(IO.File.Create(wav))
            w.Write(Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + Sound.Length) : w.Write(Encoding.ASCII.GetBytes("WAVEfmt "))
            w.Write(16) : w.Write(1S) : w.Write(Channels) : w.Write(Rate) : w.Write(Rate * Channels * 2) : w.Write(CShort(Channels * 2)) : w.Write(16S)
            w.Write(Encoding.ASCII.GetBytes("data")) : w.Write(Sound.Length) : w.Write(Sound)
        End Using
        Return wav
    End Function

    ''' <summary>
    ''' Reads fixed offsets of the 44-byte layout (tag at 20, bits at 34, data size at 40), so it
    ''' expects the data chunk directly after a 16-byte fmt chunk.
    ''' </summary>
    Private Shared Function WavData(ByVal file As String, ByRef FormatTag As Short, ByRef Bits As Short) As Byte()
        Dim b As Byte() = IO.File.ReadAllBytes(file)
        FormatTag = BitConverter.ToInt16(b, 20)
        Bits = BitConverter.ToInt16(b, 34)
        Return b.Skip(44).Take(BitConverter.ToInt32(b, 40)).ToArray()
    End Function

    ''' <summary>
    ''' StartWhenLoaded and CloseWhenFinished let ShowDialog run and return with no user input. The
    ''' "AAAA-" prefix is what Snaps() matches.
    ''' </summary>
    Private Function ExtractParameters(ByVal Source As String, ByVal IntervalSecs As Double, ByVal AudioOnly As Boolean) As vtParameters
        Dim p As New vtParameters
        p.Mode = vtParameters.ModeEnum.Extract
        With p.ExtractOptions
            .SourceVideo = Source
            .SnapshotsFolder = Folder
            .OutputAudioFile = Path.Combine(Folder, "sound.wav")
            .FrameIntervalSecs = IntervalSecs
            .SnapFilesPrefix = "AAAA-"
            .ExtractAudioOnly = AudioOnly
            .StartWhenLoaded = True
            .CloseWhenFinished = True
            .ReadOnlyTextBoxes = True
        End With
        Return p
    End Function

    ''' <summary>
    ''' ShowDialog blocks until the form closes itself; the tests then read the results from
    ''' p.Result.
    ''' </summary>
    Private Shared Sub RunExtract(ByVal p As vtParameters)
        Dim frm As New frmVideoExtract
        frm.LoadParameters(p)
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Encodes a 16x12 picture with the sound as mainModule does, with the profile that the program
    ''' reads from "{AppExe}\WM Profiles", here from beside the tests; in frmEncodeFinished the user
    ''' unticks "Play video file" and clicks OK. Mono turns the profile's sound into one channel;
    ''' Video replaces the picture.
    ''' </summary>
    Private Function RunEncode(ByVal Wav As String, Optional ByVal Mono As Boolean = False, Optional ByVal Video As String = Nothing) As vtParameters
        ' The blank 16x12 bitmap is written even when Video later replaces it as the source.
        Dim picture As String = Path.Combine(Folder, "still.bmp")
        Using b As New Bitmap(16, 12)
            b.Save(picture, Imaging.ImageFormat.Bmp)
        End Using
        If Video IsNot Nothing Then picture = Video
        Dim p As New vtParameters
        p.Mode = vtParameters.ModeEnum.Encode
        With p.EncodeOptions
            .SourceVideo = picture
            .SourceAudio = Wav
            .OutputFile = Path.Combine(Folder, "out.wmv")
            .StartWhenLoaded = True
            .CloseWhenFinished = True
            .OptionPlayVideoFile = True
        End With
        ' Result.OptionPlayVideoFile starts as True, so when a test later finds it False, that
        ' shows the unticked box was stored.
        p.Result.OptionPlayVideoFile = True

        WMUtil.Init()
        ' Only the first .prx file found in "WM Profiles" beside the test assembly is used.
        Dim prx As String = IO.File.ReadAllText(Directory.GetFiles(Path.Combine(Path.GetDirectoryName(GetType(VideoToolsTests).Assembly.Location), "WM Profiles"), "*.prx")(0))
        ' Mono rewrites the sound format: 1 channel, 88200 bytes/s (44100 x 2) and block align 2.
        ' If the exact text is not in the profile, the profile is left unchanged.
        If Mono Then prx = prx.Replace("nChannels=""2"" nSamplesPerSec=""44100"" nAvgBytesPerSec=""176400"" nBlockAlign=""4""", "nChannels=""1"" nSamplesPerSec=""44100"" nAvgBytesPerSec=""88200"" nBlockAlign=""2""")
        Dim profile As WindowsMediaLib.IWMProfile = Nothing
        WMUtil.pManager.LoadProfileByData(prx, profile)
        ' The profile is registered with its XML in WMUtil.ProfileList before the form loads.
        WMUtil.ProfileList.Add(New WMUtil.ProfileContainer(profile, prx))

        ' A Windows Forms timer ticks on the UI thread during ShowDialog's modal loop, so it can
        ' reach dialogs opened by frmVideoMix3. Checking CheckBox1.Checked first makes it answer
        ' each finished dialog only once.
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        Dim done As frmEncodeFinished = TryCast(f, frmEncodeFinished)
                                        If done IsNot Nothing AndAlso done.CheckBox1.Checked Then
                                            done.CheckBox1.Checked = False
                                            done.OK_Button.PerformClick()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        answer.Start()
        Dim frm As New frmVideoMix3
        frm.LoadParameters(p)
        frm.ShowDialog()
        ' Stopping the timer after the dialog returns keeps it from acting on forms opened later.
        answer.Stop()
        Return p
    End Function

    ''' <summary>
    ''' The sound chunks of an AVI file that the encode wrote, and its count of video frames.
    ''' </summary>
    Private Shared Function AviSound(ByVal file As String, ByRef Frames As Integer) As Byte()
        ' Walks the movi list chunk by chunk until idx1, counting 00db chunks as frames and
        ' collecting the data of every other chunk as sound. Frames is only incremented, so
        ' callers pass 0.
        Dim avi As Byte() = IO.File.ReadAllBytes(file)
        Dim audio As New List(Of Byte)
        ' The search decodes the whole file as ASCII and starts just after the first "movi", at
        ' the first chunk id.
        Dim pos As Integer = Encoding.ASCII.GetString(avi).IndexOf("movi") + 4
        While Encoding.ASCII.GetString(avi, pos, 4) <> "idx1"
            Dim size As Integer = BitConverter.ToInt32(avi, pos + 4)
            If Encoding.ASCII.GetString(avi, pos, 4) = "00db" Then Frames += 1 Else audio.AddRange(avi.Skip(pos + 8).Take(size))
            ' The odd-size pad byte is skipped the same way WriteAvi writes it.
            pos += 8 + size + (size And 1)
        End While
        Return audio.ToArray()
    End Function

    ''' <summary>
    ''' Counts sign changes between neighbours, with zero counted as non-negative. Tone crosses
    ''' about twice per 62.8 samples.
    ''' </summary>
    Private Shared Function Crossings(ByVal Samples As Short()) As Integer
        Return Enumerable.Range(1, Samples.Length - 1).Count(Function(i) (Samples(i - 1) < 0) <> (Samples(i) < 0))
    End Function

    Private Function Snaps() As Integer()
        ' Parses the number after the 5-character prefix and sorts numerically, so 10 comes after
        ' 2.
        Return Directory.GetFiles(Folder, "AAAA-*.jpg").Select(Function(f) CInt(Path.GetFileNameWithoutExtension(f).Substring(5))).OrderBy(Function(n) n).ToArray()
    End Function
#End Region

    <Fact>
    Public Sub Extract_SavesOneSnapshotPerIntervalAndTheSound()
        ' 5 s of stereo at 8000 Hz, matching 10 frames 0.5 s apart; a 2 s interval is expected to
        ' give files 0, 1 and 2.
        Dim sound As Byte() = ToBytes(Tone(2 * 8000 * 5))
        Dim p As vtParameters = ExtractParameters(WriteAvi("clip.avi", 10, 0.5, 16, sound), 2, False)

        RunExtract(p)

        Assert.Equal(0, p.Result.ExitCode)
        Assert.Equal(2, p.Result.TotalSnaps)
        Assert.Equal(New Integer() {0, 1, 2}, Snaps())
        ' Snapshots are expected at 120x80 even though the source frames are 8x6.
        Using snap As New Bitmap(Path.Combine(Folder, "AAAA-1.jpg"))
            Assert.Equal(New Size(120, 80), snap.Size)
        End Using
        Dim tag, bits As Short
        ' 16-bit sound is expected back byte for byte as PCM (tag 1).
        Assert.Equal(sound, WavData(p.ExtractOptions.OutputAudioFile, tag, bits))
        Assert.Equal(1S, tag)
    End Sub

    <Fact>
    Public Sub Extract_TopDownClipGivesTheSnapshotsOfTheSameClipStoredBottomUp()
        Dim sound As Byte() = ToBytes(Tone(2 * 8000 * 2))
        Dim snap As String = Path.Combine(Folder, "AAAA-0.jpg")
        ' The snapshot path is the same in both runs, so it is deleted to make the second run's
        ' file the one compared.
        RunExtract(ExtractParameters(WriteAvi("up.avi", 4, 0.5, 16, sound), 2, False))
        Dim upright As Byte() = IO.File.ReadAllBytes(snap)
        IO.File.Delete(snap)

        RunExtract(ExtractParameters(WriteAvi("down.avi", 4, 0.5, 16, sound, True), 2, False))

        Assert.Equal(upright, IO.File.ReadAllBytes(snap))
    End Sub

    <Fact>
    Public Sub Extract_NumbersSnapshotsByIntervalAndSkipsIntervalsWithoutFrames()
        ' Frames at 0, 2 and 4 s with a 0.5 s interval fall in intervals 0, 4 and 8.
        Dim p As vtParameters = ExtractParameters(WriteAvi("slow.avi", 3, 2, 16, ToBytes(Tone(2 * 8000 * 6))), 0.5, False)

        ' Frames at 0, 2 and 4 s, with 6 s of sound.
        RunExtract(p)

        Assert.Equal(New Integer() {0, 4, 8}, Snaps())
        Assert.Equal(8, p.Result.TotalSnaps)
    End Sub

    <Fact>
    Public Sub Extract_Writes24BitSoundAsFloat()
        ' Includes the 24-bit extremes. Each sample keeps the low 3 little-endian bytes of its
        ' Int32, so with the default 2 channels the 6 samples form 3 sample frames of 6 bytes.
        Dim samples As Integer() = {0, 4194304, -8388608, 8388607, -1, 123456}
        Dim sound As Byte() = samples.SelectMany(Function(s) BitConverter.GetBytes(s).Take(3)).ToArray()
        Dim p As vtParameters = ExtractParameters(WriteAvi("deep.avi", 0, 0, 24, sound), 2, True)

        RunExtract(p)

        Assert.Equal(0, p.Result.ExitCode)
        Dim tag, bits As Short
        Dim data As Byte() = WavData(p.ExtractOptions.OutputAudioFile, tag, bits)
        ' Tag 3 is IEEE float; each sample is expected as s / 2^23, so 4194304 gives 0.5 and
        ' -8388608 gives -1.0.
        Assert.Equal(3S, tag)
        Assert.Equal(32S, bits)
        Dim floats As Single() = Enumerable.Range(0, data.Length \ 4).Select(Function(i) BitConverter.ToSingle(data, i * 4)).ToArray()
        Assert.Equal(samples.Select(Function(s) CSng(s / 8388608)).ToArray(), floats)
    End Sub

    ''' <summary>Runs the extract, closing each error message box as soon as it shows.</summary>
    Private Shared Sub RunExtractClosingMessages(ByVal p As vtParameters)
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    ' OpenForms is copied to a list first, because closing a form
                                    ' changes the collection while it is being enumerated.
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If f.GetType().Name.Contains("MessageBox") Then f.Close()
                                    Next
                                End Sub
        closer.Start()
        RunExtract(p)
        closer.Stop()
    End Sub

    <Fact>
    Public Sub Extract_MissingSourceLeavesNonZeroExitCode()
        ' This file is never written.
        Dim p As vtParameters = ExtractParameters(Path.Combine(Folder, "none.avi"), 2, False)

        RunExtractClosingMessages(p)

        Assert.NotEqual(0, p.Result.ExitCode)
        Assert.Empty(Snaps())

        ' A source that is there but cannot be read fails the same way.
        Dim junk As String = Path.Combine(Folder, "junk.avi")
        IO.File.WriteAllText(junk, "not a video")
        p = ExtractParameters(junk, 2, False)
        RunExtractClosingMessages(p)
        Assert.NotEqual(0, p.Result.ExitCode)
        Assert.Empty(Snaps())
    End Sub

    <Fact>
    Public Sub Extract_KeepsTheFirstTwoChannelsOfASixChannelSound()
        ' Six channels, sample value frame * 10 + channel.
        Dim six As Short() = Enumerable.Range(0, 6 * 800).Select(Function(i) CShort((i \ 6) * 10 + i Mod 6)).ToArray()
        Dim p As vtParameters = ExtractParameters(WriteAvi("six.avi", 0, 0, 16, ToBytes(six), Channels:=6), 2, True)

        RunExtract(p)

        Assert.Equal(0, p.Result.ExitCode)
        Dim tag, bits As Short
        Assert.Equal(ToBytes(six.Where(Function(v, i) i Mod 6 < 2).ToArray()), WavData(p.ExtractOptions.OutputAudioFile, tag, bits))

    End Sub

    <Fact>
    Public Sub Encode_PictureAndSoundGiveVideoOfTheSoundsLengthAndSavePlayChoice()
        ' 1.5 s of stereo 44100 Hz sound, the profile's own format.
        Dim sound As Byte() = ToBytes(Tone(2 * 44100 * 3 \ 2))

        Dim p As vtParameters = RunEncode(WriteWav("song.wav", 44100, 2, sound))

        Assert.False(p.Result.OptionPlayVideoFile)
        ' The output is an AVI of whole one-second frames of the picture, carrying the sound.
        Assert.Equal("AVI ", Encoding.ASCII.GetString(IO.File.ReadAllBytes(p.EncodeOptions.OutputFile), 8, 4))
        Dim frames As Integer
        Dim audio As Byte() = AviSound(p.EncodeOptions.OutputFile, frames)
        Assert.Equal(sound, audio.Take(sound.Length).ToArray())
        ' The sound fills whole frames at 4 bytes per stereo sample frame, so 1.5 s is expected to
        ' become 2 frames (176400 bytes each), with 3 allowed.
        Assert.Equal(frames * 44100 * 4, audio.Length)
        Assert.InRange(frames, 2, 3)

        ' A picture whose size is no multiple of 4 gives the writer's input its own size, so each
        ' frame is as large as the header says.
        Dim odd As String = Path.Combine(Folder, "odd.bmp")
        Using b As New Bitmap(18, 14)
            b.Save(odd, Imaging.ImageFormat.Bmp)
        End Using
        Dim avi As Byte() = IO.File.ReadAllBytes(RunEncode(p.EncodeOptions.SourceAudio, Video:=odd).EncodeOptions.OutputFile)
        Dim text As String = Encoding.ASCII.GetString(avi)
        ' The first strf is expected to be the video's BITMAPINFOHEADER; width sits 12 bytes after
        ' the id (8 bytes of chunk header plus biSize) and height at 16.
        Dim strf As Integer = text.IndexOf("strf")
        Assert.Equal(New Integer() {18, 14}, {BitConverter.ToInt32(avi, strf + 12), BitConverter.ToInt32(avi, strf + 16)})
        ' 18 pixels x 3 bytes = 54, padded to 56 because bitmap rows align to 4 bytes, times 14
        ' rows.
        Assert.Equal(56 * 14, BitConverter.ToInt32(avi, text.IndexOf("00db") + 4))
    End Sub

    <Fact>
    Public Sub Encode_SoundAtAnotherRateOrInMonoKeepsItsLengthAndPitch()
        ' 1.5 s of a tone, stereo at 48000 Hz and mono at 44100 Hz, into the profile's 44100 Hz stereo.
        For Each format As Integer() In {New Integer() {48000, 2}, New Integer() {44100, 1}}
            ' 48000 x 2 x 1.5 = 144000 samples, and 44100 x 1 x 1.5 = 66150 samples.
            Dim sine As Short() = Tone(format(0) * format(1) * 3 \ 2)
            Dim frames As Integer
            Dim audio As Byte() = AviSound(RunEncode(WriteWav(format(0) & ".wav", format(0), CShort(format(1)), ToBytes(sine))).EncodeOptions.OutputFile, frames)

            ' Every format(1)-th sample is the left channel for stereo, or every sample for mono.
            Dim source As Short() = sine.Where(Function(s, i) i Mod format(1) = 0).ToArray()
            ' Output is 16-bit stereo, so the left sample is the first 2 bytes of each 4-byte
            ' frame.
            Dim left As Short() = Enumerable.Range(0, audio.Length \ 4).Select(Function(i) BitConverter.ToInt16(audio, i * 4)).ToArray()
            ' The sound lasts 1.5 s at the output's rate and crosses zero as often as the source.
            Assert.InRange(Array.FindLastIndex(left, Function(s) s <> 0) + 1, 44100 * 3 \ 2 - 2, 44100 * 3 \ 2 + 2)
            ' A tone resampled at the wrong rate would change pitch and cross zero a different
            ' number of times.
            Assert.InRange(Crossings(left), Crossings(source) - 2, Crossings(source) + 2)
        Next

        ' Into a mono profile, each sample of a stereo sound is half its left plus half its right.
        Dim pairs As Short() = Tone(2 * 44100)
        ' Tone(2 * 44100) is 1 s of stereo; in the mono output, sample n sits at byte 2n.
        Dim mono As Byte() = AviSound(RunEncode(WriteWav("pairs.wav", 44100, 2, ToBytes(pairs)), True).EncodeOptions.OutputFile, 0)
        For Each n As Integer In {10, 1000, 30000}
            ' Each channel is halved with integer division (truncating toward zero) before adding,
            ' so the sum cannot overflow Short.
            Assert.Equal(CShort(pairs(2 * n) \ 2 + pairs(2 * n + 1) \ 2), BitConverter.ToInt16(mono, 2 * n))
        Next
    End Sub

    <Fact>
    Public Sub Encode_VideoWithASoundFileThatCannotBeRead_EndsWithSilence()
        Dim junk As String = Path.Combine(Folder, "junk.wav")
        IO.File.WriteAllText(junk, "not a sound")
        ' The video is a 4-frame AVI clip with its own sound, while the separate sound file is
        ' just text.
        Dim p As vtParameters = RunEncode(junk, Video:=WriteAvi("clip.avi", 4, 0.5, 16, ToBytes(Tone(2 * 8000 * 2))))

        Dim frames As Integer
        Dim audio As Byte() = AviSound(p.EncodeOptions.OutputFile, frames)
        Assert.True(frames > 0)
        Assert.NotEmpty(audio)
        ' Sound chunks are expected to be present but all zero.
        Assert.True(audio.All(Function(b) b = 0))
    End Sub

End Class
