' Stand-in for WindowsMediaLib, the .NET interop library for the Windows Media Format SDK: the profile
' manager, profiles read from .prx XML, and the writer that VideoTools calls. There is no Windows
' Media codec here: the writer takes RGB24 video and PCM sound on its inputs and writes them as an
' uncompressed AVI file (RIFF 'AVI ' with an idx1 index) whatever the output file's extension.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Runtime.InteropServices
Imports WindowsMediaLib.Defs

Namespace WindowsMediaLib

#Region "Enums, structures, interfaces"
    Public Enum WMVersion
        V9_0 = &H90000
    End Enum

    <Flags()> _
    Public Enum SampleFlag
        None = 0
    End Enum

    Public Structure WriterStatistics
        Public qwSampleCount As Long
        Public qwByteCount As Long
    End Structure

    Public Interface INSSBuffer
        Function GetBuffer(ByRef ppdwBuffer As IntPtr) As Integer
        Function SetLength(ByVal dwLength As Integer) As Integer
    End Interface

    Public Interface IWMMediaProps
        Sub GetMediaType(ByVal pType As AMMediaType, ByRef pcbType As Integer)
        Sub SetMediaType(ByVal pType As AMMediaType)
    End Interface

    Public Interface IWMInputMediaProps
        Inherits IWMMediaProps
    End Interface

    Public Interface IWMStreamConfig
        Sub GetStreamType(ByRef pguidStreamType As Guid)
    End Interface

    Public Interface IWMProfile
        Sub GetName(ByVal pwszName As StringBuilder, ByRef pcchName As Integer)
        Sub GetStreamCount(ByRef pcStreams As Integer)
        Sub GetStreamByNumber(ByVal wStreamNum As Short, ByRef ppConfig As IWMStreamConfig)
        Sub ReconfigStream(ByVal pConfig As IWMStreamConfig)
    End Interface

    Public Interface IWMProfileManager
        Sub LoadProfileByData(ByVal pwszProfile As String, ByRef ppProfile As IWMProfile)
    End Interface

    Public Interface IWMProfileManager2
        Inherits IWMProfileManager
        Sub SetSystemProfileVersion(ByVal dwVersion As WMVersion)
    End Interface

    Public Interface IWMWriter
        Sub SetProfile(ByVal pProfile As IWMProfile)
        Sub SetOutputFilename(ByVal pwszFilename As String)
        Sub GetInputCount(ByRef pcInputs As Integer)
        Sub GetInputProps(ByVal dwInputNum As Integer, ByRef ppInput As IWMInputMediaProps)
        Sub BeginWriting()
        Sub EndWriting()
        Sub AllocateSample(ByVal dwSampleSize As Integer, ByRef ppSample As INSSBuffer)
        Sub WriteSample(ByVal dwInputNum As Integer, ByVal cnsSampleTime As Long, ByVal dwFlags As SampleFlag, ByVal pSample As INSSBuffer)
    End Interface

    Public Interface IWMWriterAdvanced2
        Sub GetStatistics(ByVal wStreamNum As Short, ByRef pStats As WriterStatistics)
    End Interface
#End Region

    Public NotInheritable Class WMUtils
        Public Shared Sub WMCreateWriter(ByVal pUnkCert As IntPtr, ByRef ppWriter As IWMWriter)
            ppWriter = New AviWriter
        End Sub

        Public Shared Sub WMCreateProfileManager(ByRef ppProfileManager As IWMProfileManager)
            ppProfileManager = New ProfileManager
        End Sub
    End Class

#Region "Profiles"
    ''' <summary>
    ''' One stream of a profile (or one writer input): an audio stream is PCM of the profile's
    ''' channels, rate and sample size; a video stream is RGB24 of the profile's size and frame time.
    ''' </summary>
    Friend Class StreamProps
        Implements IWMStreamConfig, IWMInputMediaProps

        Public Major As Guid
        Public Number As Short
        Public Width As Integer
        Public Height As Integer
        Public AvgTimePerFrame As Long
        Public Channels As Short = 2
        Public SamplesPerSec As Integer = 44100
        Public BitsPerSample As Short = 16

        Public ReadOnly Property IsVideo() As Boolean
            Get
                Return Major = MediaType.Video
            End Get
        End Property

        Public ReadOnly Property BlockAlign() As Short
            Get
                Return CShort(Channels * BitsPerSample \ 8)
            End Get
        End Property

        Public ReadOnly Property FrameSize() As Integer
            Get
                Return ((Width * 3 + 3) And Not 3) * Height
            End Get
        End Property

        Public Function Clone() As StreamProps
            Return DirectCast(MemberwiseClone(), StreamProps)
        End Function

        Public Function CreateFormat() As Object
            If IsVideo Then
                Dim vih As New VideoInfoHeader
                vih.SrcRect = New System.Drawing.Rectangle(0, 0, Width, Height)
                vih.TargetRect = vih.SrcRect
                vih.AvgTimePerFrame = AvgTimePerFrame
                vih.BmiHeader.Size = 40
                vih.BmiHeader.Width = Width
                vih.BmiHeader.Height = Height
                vih.BmiHeader.Planes = 1
                vih.BmiHeader.BitCount = 24
                vih.BmiHeader.ImageSize = FrameSize
                Return vih
            End If
            Dim wfx As New WaveFormatEx
            wfx.wFormatTag = 1
            wfx.nChannels = Channels
            wfx.nSamplesPerSec = SamplesPerSec
            wfx.nBlockAlign = BlockAlign
            wfx.nAvgBytesPerSec = SamplesPerSec * BlockAlign
            wfx.wBitsPerSample = BitsPerSample
            Return wfx
        End Function

        Public Sub GetStreamType(ByRef pguidStreamType As Guid) Implements IWMStreamConfig.GetStreamType
            pguidStreamType = Major
        End Sub

        ''' <summary>
        ''' With pType Nothing only the size of the format block is given.
        ''' </summary>
        Public Sub GetMediaType(ByVal pType As AMMediaType, ByRef pcbType As Integer) Implements IWMMediaProps.GetMediaType
            Dim format As Object = CreateFormat()
            ' pcbType here is the size of the format block alone; the Windows Media Format SDK
            ' reports the size of the whole media type structure together with its format block.
            pcbType = Marshal.SizeOf(format)
            If pType Is Nothing Then Exit Sub
            pType.majorType = Major
            pType.subType = If(IsVideo, MediaSubType.RGB24, MediaSubType.PCM)
            pType.formatType = If(IsVideo, FormatType.VideoInfo, FormatType.WaveEx)
            pType.formatSize = pcbType
            pType.formatPtr = Marshal.AllocCoTaskMem(pcbType)
            Marshal.StructureToPtr(format, pType.formatPtr, False)
        End Sub

        Public Sub SetMediaType(ByVal pType As AMMediaType) Implements IWMMediaProps.SetMediaType
            If IsVideo Then
                Dim vih As New VideoInfoHeader
                Marshal.PtrToStructure(pType.formatPtr, vih)
                Width = vih.BmiHeader.Width
                Height = Math.Abs(vih.BmiHeader.Height)
                AvgTimePerFrame = vih.AvgTimePerFrame
            Else
                Dim wfx As New WaveFormatEx
                Marshal.PtrToStructure(pType.formatPtr, wfx)
                Channels = wfx.nChannels
                SamplesPerSec = wfx.nSamplesPerSec
                BitsPerSample = wfx.wBitsPerSample
            End If
        End Sub
    End Class

    Friend Class Profile
        Implements IWMProfile

        Public Name As String
        Public Streams As New List(Of StreamProps)

        Public Sub GetName(ByVal pwszName As StringBuilder, ByRef pcchName As Integer) Implements IWMProfile.GetName
            If pwszName IsNot Nothing Then
                pwszName.Length = 0
                pwszName.Append(If(Name.Length < pcchName, Name, Name.Substring(0, Math.Max(0, pcchName - 1))))
            End If
            pcchName = Name.Length + 1
        End Sub

        Public Sub GetStreamCount(ByRef pcStreams As Integer) Implements IWMProfile.GetStreamCount
            pcStreams = Streams.Count
        End Sub

        Public Sub GetStreamByNumber(ByVal wStreamNum As Short, ByRef ppConfig As IWMStreamConfig) Implements IWMProfile.GetStreamByNumber
            For Each s As StreamProps In Streams
                If s.Number = wStreamNum Then
                    ppConfig = s
                    Exit Sub
                End If
            Next
            Throw New COMException("No stream " & wStreamNum & " in the profile", &HC00D002B)
        End Sub

        ''' <summary>
        ''' The stream objects are the profile's own, so their changes are already in place.
        ''' </summary>
        Public Sub ReconfigStream(ByVal pConfig As IWMStreamConfig) Implements IWMProfile.ReconfigStream
            ' Here this only checks that the object belongs to the profile; in the Windows Media
            ' Format SDK the stream object from GetStreamByNumber is a copy, and this call is what
            ' copies its settings back into the profile.
            If Not Streams.Contains(DirectCast(pConfig, StreamProps)) Then Throw New COMException("Stream not in the profile", &HC00D002B)
        End Sub
    End Class

    ''' <summary>
    ''' Reads a .prx profile: the profile's name, and for each streamconfig its majortype and
    ''' streamnumber with the waveformatex (nChannels, nSamplesPerSec, wBitsPerSample) or the
    ''' videoinfoheader (avgtimeperframe, bitmapinfoheader biwidth and biheight).
    ''' </summary>
    Friend Class ProfileManager
        Implements IWMProfileManager2

        Public Sub LoadProfileByData(ByVal pwszProfile As String, ByRef ppProfile As IWMProfile) Implements IWMProfileManager.LoadProfileByData
            Dim doc As New XmlDocument
            doc.LoadXml(pwszProfile)
            Dim root As XmlElement = doc.DocumentElement
            If root Is Nothing OrElse root.Name.ToLowerInvariant <> "profile" Then Throw New COMException("Not a profile", &HC00D0BC8)
            Dim p As New Profile
            p.Name = root.GetAttribute("name")
            For Each sc As XmlElement In root.GetElementsByTagName("streamconfig")
                Dim s As New StreamProps
                s.Major = New Guid(sc.GetAttribute("majortype"))
                s.Number = CShort(sc.GetAttribute("streamnumber"))
                If s.IsVideo Then
                    Dim vih As XmlElement = FindElement(sc, "videoinfoheader")
                    Dim bih As XmlElement = FindElement(sc, "bitmapinfoheader")
                    s.AvgTimePerFrame = CLng(Attr(vih, "avgtimeperframe", "333667"))
                    s.Width = CInt(Attr(bih, "biwidth", "0"))
                    s.Height = Math.Abs(CInt(Attr(bih, "biheight", "0")))
                ElseIf s.Major = MediaType.Audio Then
                    Dim wfx As XmlElement = FindElement(sc, "waveformatex")
                    s.Channels = CShort(Attr(wfx, "nChannels", "2"))
                    s.SamplesPerSec = CInt(Attr(wfx, "nSamplesPerSec", "44100"))
                    s.BitsPerSample = CShort(Attr(wfx, "wBitsPerSample", "16"))
                Else
                    Continue For
                End If
                p.Streams.Add(s)
            Next
            ppProfile = p
        End Sub

        ''' <summary>
        ''' The version is ignored here, with an empty body; in the Windows Media Format SDK this
        ''' call chooses which version of the system profiles the manager loads.
        ''' </summary>
        Public Sub SetSystemProfileVersion(ByVal dwVersion As WMVersion) Implements IWMProfileManager2.SetSystemProfileVersion
        End Sub

        Private Shared Function FindElement(ByVal parent As XmlElement, ByVal name As String) As XmlElement
            For Each e As XmlElement In parent.GetElementsByTagName("*")
                If String.Equals(e.Name, name, StringComparison.OrdinalIgnoreCase) Then Return e
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' An attribute by name without regard to case, or the default when it is missing.
        ''' </summary>
        Private Shared Function Attr(ByVal e As XmlElement, ByVal name As String, ByVal defaultValue As String) As String
            If e IsNot Nothing Then
                For Each a As XmlAttribute In e.Attributes
                    If String.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase) Then Return a.Value
                Next
            End If
            Return defaultValue
        End Function
    End Class
#End Region

#Region "Writer"
    ''' <summary>
    ''' A sample buffer over unmanaged memory; the writer frees it when the sample is written.
    ''' </summary>
    Friend Class NSSBuffer
        Implements INSSBuffer

        Public Data As IntPtr
        Public MaxLength As Integer
        Public Length As Integer

        Public Sub New(ByVal Size As Integer)
            MaxLength = Size
            Data = Marshal.AllocHGlobal(Math.Max(1, Size))
        End Sub

        Public Function GetBuffer(ByRef ppdwBuffer As IntPtr) As Integer Implements INSSBuffer.GetBuffer
            ppdwBuffer = Data
            Return 0
        End Function

        Public Function SetLength(ByVal dwLength As Integer) As Integer Implements INSSBuffer.SetLength
            If dwLength > MaxLength Then Return &H80070057
            Length = dwLength
            Return 0
        End Function

        Public Sub Free()
            If Data <> IntPtr.Zero Then Marshal.FreeHGlobal(Data)
            Data = IntPtr.Zero
        End Sub

        Protected Overrides Sub Finalize()
            Free()
            MyBase.Finalize()
        End Sub
    End Class

    ''' <summary>
    ''' The writer: one input per profile stream. BeginWriting writes the AVI headers, each
    ''' WriteSample one chunk ('00db' video, '01wb' sound), EndWriting the index and the sizes.
    ''' </summary>
    Friend Class AviWriter
        Implements IWMWriter, IWMWriterAdvanced2

        Private Inputs As New List(Of StreamProps)
        Private FileName As String
        Private fs As FileStream
        Private bw As BinaryWriter
        Private VideoInput As StreamProps
        Private AudioInput As StreamProps
        Private VideoFrames As Integer
        Private AudioBytes As Long
        Private Index As New MemoryStream
        Private MoviStart As Long
        Private PatchTotalFrames, PatchVideoLength, PatchAudioLength, PatchMoviSize As Long
        Private SampleCounts As New Dictionary(Of Integer, WriterStatistics)

        Public Sub SetProfile(ByVal pProfile As IWMProfile) Implements IWMWriter.SetProfile
            Inputs.Clear()
            For Each s As StreamProps In DirectCast(pProfile, Profile).Streams
                Inputs.Add(s.Clone())
            Next
        End Sub

        Public Sub SetOutputFilename(ByVal pwszFilename As String) Implements IWMWriter.SetOutputFilename
            FileName = pwszFilename
        End Sub

        Public Sub GetInputCount(ByRef pcInputs As Integer) Implements IWMWriter.GetInputCount
            pcInputs = Inputs.Count
        End Sub

        ''' <summary>
        ''' Returns the writer's own input object, so SetMediaType on it changes the writer at once;
        ''' the Windows Media writer hands out a copy whose changes take effect only through
        ''' IWMWriter.SetInputProps.
        ''' </summary>
        Public Sub GetInputProps(ByVal dwInputNum As Integer, ByRef ppInput As IWMInputMediaProps) Implements IWMWriter.GetInputProps
            ppInput = Inputs(dwInputNum)
        End Sub

        Public Sub AllocateSample(ByVal dwSampleSize As Integer, ByRef ppSample As INSSBuffer) Implements IWMWriter.AllocateSample
            ppSample = New NSSBuffer(dwSampleSize)
        End Sub

        Private Sub FourCC(ByVal s As String)
            bw.Write(Encoding.ASCII.GetBytes(s))
        End Sub

        Public Sub BeginWriting() Implements IWMWriter.BeginWriting
            VideoInput = Inputs.Find(Function(s) s.IsVideo)
            AudioInput = Inputs.Find(Function(s) Not s.IsVideo)
            If FileName Is Nothing OrElse FileName = "" Then Throw New COMException("No output file name", &H80070057)
            fs = New FileStream(FileName, FileMode.Create, FileAccess.ReadWrite)
            bw = New BinaryWriter(fs)
            Dim nStreams As Integer = If(VideoInput Is Nothing, 0, 1) + If(AudioInput Is Nothing, 0, 1)

            FourCC("RIFF") : bw.Write(0) : FourCC("AVI ")
            FourCC("LIST")
            Dim hdrlSizePos As Long = fs.Position
            bw.Write(0) : FourCC("hdrl")
            FourCC("avih") : bw.Write(56)
            bw.Write(If(VideoInput Is Nothing, 0, CInt(VideoInput.AvgTimePerFrame \ 10)))
            bw.Write(0) : bw.Write(0) : bw.Write(&H10) ' AVIF_HASINDEX
            PatchTotalFrames = fs.Position
            bw.Write(0) : bw.Write(0) : bw.Write(nStreams)
            bw.Write(If(VideoInput Is Nothing, 0, VideoInput.FrameSize))
            bw.Write(If(VideoInput Is Nothing, 0, VideoInput.Width))
            bw.Write(If(VideoInput Is Nothing, 0, VideoInput.Height))
            bw.Write(New Byte(15) {})
            If VideoInput IsNot Nothing Then
                Dim strl As Long = BeginList("strl")
                FourCC("strh") : bw.Write(56)
                FourCC("vids") : FourCC("DIB ") : bw.Write(0) : bw.Write(0) : bw.Write(0)
                bw.Write(CInt(VideoInput.AvgTimePerFrame)) : bw.Write(10000000) : bw.Write(0)
                PatchVideoLength = fs.Position
                bw.Write(0) : bw.Write(VideoInput.FrameSize) : bw.Write(-1) : bw.Write(0)
                bw.Write(0S) : bw.Write(0S) : bw.Write(CShort(VideoInput.Width)) : bw.Write(CShort(VideoInput.Height))
                FourCC("strf") : bw.Write(40)
                bw.Write(40) : bw.Write(VideoInput.Width) : bw.Write(VideoInput.Height) : bw.Write(1S) : bw.Write(24S)
                bw.Write(0) : bw.Write(VideoInput.FrameSize) : bw.Write(0) : bw.Write(0) : bw.Write(0) : bw.Write(0)
                EndList(strl)
            End If
            If AudioInput IsNot Nothing Then
                Dim strl As Long = BeginList("strl")
                FourCC("strh") : bw.Write(56)
                FourCC("auds") : bw.Write(0) : bw.Write(0) : bw.Write(0) : bw.Write(0)
                bw.Write(CInt(AudioInput.BlockAlign)) : bw.Write(AudioInput.SamplesPerSec * AudioInput.BlockAlign) : bw.Write(0)
                PatchAudioLength = fs.Position
                bw.Write(0) : bw.Write(AudioInput.SamplesPerSec * AudioInput.BlockAlign) : bw.Write(-1) : bw.Write(CInt(AudioInput.BlockAlign))
                bw.Write(0L)
                FourCC("strf") : bw.Write(18)
                bw.Write(1S) : bw.Write(AudioInput.Channels) : bw.Write(AudioInput.SamplesPerSec)
                bw.Write(AudioInput.SamplesPerSec * AudioInput.BlockAlign) : bw.Write(AudioInput.BlockAlign)
                bw.Write(AudioInput.BitsPerSample) : bw.Write(0S)
                EndList(strl)
            End If
            EndList(hdrlSizePos)
            PatchMoviSize = BeginList("movi")
            MoviStart = PatchMoviSize + 4
        End Sub

        ''' <summary>
        ''' Writes LIST, a size placeholder and the list type; returns the position of the size.
        ''' </summary>
        Private Function BeginList(ByVal listType As String) As Long
            FourCC("LIST")
            Dim sizePos As Long = fs.Position
            bw.Write(0)
            FourCC(listType)
            Return sizePos
        End Function

        Private Sub EndList(ByVal sizePos As Long)
            Patch(sizePos, CInt(fs.Position - sizePos - 4))
        End Sub

        Private Sub Patch(ByVal pos As Long, ByVal value As Integer)
            Dim cur As Long = fs.Position
            fs.Position = pos
            bw.Write(value)
            fs.Position = cur
        End Sub

        ''' <summary>
        ''' The sample time and flags are ignored here: chunks go into the file in the order of the
        ''' calls, and video timing comes only from the profile's frame time, whereas the Windows
        ''' Media writer places each sample by its presentation time.
        ''' </summary>
        Public Sub WriteSample(ByVal dwInputNum As Integer, ByVal cnsSampleTime As Long, ByVal dwFlags As SampleFlag, ByVal pSample As INSSBuffer) Implements IWMWriter.WriteSample
            Dim sample As NSSBuffer = DirectCast(pSample, NSSBuffer)
            Dim input As StreamProps = Inputs(dwInputNum)
            Dim id As String
            If input Is VideoInput Then
                id = "00db"
                VideoFrames += 1
            ElseIf input Is AudioInput Then
                id = If(VideoInput Is Nothing, "00wb", "01wb")
                AudioBytes += sample.Length
            Else
                sample.Free()
                Exit Sub
            End If
            Dim data(sample.Length - 1) As Byte
            Marshal.Copy(sample.Data, data, 0, sample.Length)
            sample.Free()

            Dim iw As New BinaryWriter(Index)
            iw.Write(Encoding.ASCII.GetBytes(id)) : iw.Write(&H10) : iw.Write(CInt(fs.Position - MoviStart)) : iw.Write(data.Length)
            FourCC(id) : bw.Write(data.Length) : bw.Write(data)
            If (data.Length And 1) = 1 Then bw.Write(CByte(0))

            Dim st As WriterStatistics
            SampleCounts.TryGetValue(dwInputNum, st)
            st.qwSampleCount += 1
            st.qwByteCount += data.Length
            SampleCounts(dwInputNum) = st
        End Sub

        Public Sub EndWriting() Implements IWMWriter.EndWriting
            If fs Is Nothing Then Exit Sub
            EndList(PatchMoviSize)
            FourCC("idx1") : bw.Write(CInt(Index.Length)) : bw.Write(Index.ToArray())
            Patch(4, CInt(fs.Length - 8))
            Patch(PatchTotalFrames, VideoFrames)
            If VideoInput IsNot Nothing Then Patch(PatchVideoLength, VideoFrames)
            If AudioInput IsNot Nothing Then Patch(PatchAudioLength, CInt(AudioBytes \ AudioInput.BlockAlign))
            bw.Close()
            fs = Nothing
        End Sub

        ''' <summary>
        ''' Samples and bytes written: of input wStreamNum - 1, or of all inputs for 0.
        ''' </summary>
        Public Sub GetStatistics(ByVal wStreamNum As Short, ByRef pStats As WriterStatistics) Implements IWMWriterAdvanced2.GetStatistics
            pStats = New WriterStatistics
            For Each kv As KeyValuePair(Of Integer, WriterStatistics) In SampleCounts
                If wStreamNum = 0 OrElse kv.Key = wStreamNum - 1 Then
                    pStats.qwSampleCount += kv.Value.qwSampleCount
                    pStats.qwByteCount += kv.Value.qwByteCount
                End If
            Next
        End Sub
    End Class
#End Region

End Namespace
