' Re-encodes a video file together with a separate audio file into a Windows Media file, using the
' profile chosen on the form. PrepareCallback must run first. It builds a DirectShow graph with no
' reference clock, in which a sample grabber hands each decoded RGB24 frame to VideoCallbackClass
' and a null renderer discards it. WriteVideoFile then configures the writer from the profile and
' runs a UI-thread loop. The loop writes each waiting frame, followed by one frame's worth of
' Bass-decoded audio from AudioWriterClass. The graph thread and the UI thread exchange frames
' through one shared buffer guarded by the SampleWaiting flag.
Option Explicit On 
Imports System.IO

Imports System.Runtime.InteropServices
Imports DirectShowLib
Imports WindowsMediaLib
Imports WindowsMediaLib.Defs
Imports System.ComponentModel
Imports VideoTools.Bass

Public Class frmVideoMix3

    Private Const S_OK As Integer = 0

    ''' <summary>
    ''' Graph interfaces are all views of the one FilterGraph object; they are set by
    ''' PrepareCallback and then used by WriteVideoFile and VideoStreamEnded.
    ''' </summary>
    Dim fg As FilterGraph
    Dim imedfilter As IMediaFilter
    Dim ifg2 As IGraphBuilder
    Dim imc As IMediaControl
    Dim ime As IMediaEvent
    Dim iSeek As IMediaSeeking

    ''' <summary>
    ''' Shared with the paint handler, which draws the most recently grabbed frame as a preview.
    ''' </summary>
    Dim wVideoCallback As VideoCallbackClass
    Dim AudioWriter As AudioWriterClass

    ''' <summary>
    ''' Set by btnPreviewCall and polled once per pass of the write loop.
    ''' </summary>
    Dim CancelRender As Boolean

    <DllImport("kernel32.dll", EntryPoint:="RtlMoveMemory")> _
    Private Shared Sub RtlMoveMemory(ByVal Destination As Integer, ByVal Source As Integer, ByVal Length As Integer)
    End Sub

    <DllImport("kernel32.dll", EntryPoint:="RtlZeroMemory")> _
    Private Shared Sub ZeroMemory(ByVal addr As IntPtr, ByVal size As IntPtr)
    End Sub

    ''' <summary>
    ''' Builds the chain source, then SampleGrabber, then NullRenderer, and copies the duration,
    ''' frame size, frame time and row order into a new VideoCallbackClass. Returns 0 on success; on
    ''' any exception it returns the last HRESULT held in hr.
    ''' </summary>
    Public Function PrepareCallback(ByVal wFile As String) As Integer
        Dim hr As Integer
        Try
            fg = New FilterGraph
            ifg2 = CType(fg, IFilterGraph2)
            imedfilter = fg
            imc = fg
            ime = fg

            Dim SourceFilter As IBaseFilter
            ' DirectShow picks a source filter able to read the file; its video pin is found by
            ' name below.
            hr = ifg2.AddSourceFilter(wFile, "Source video", SourceFilter)
            DirectShowLib.DsError.ThrowExceptionForHR(hr)

            DSUtil.DisplayPins(SourceFilter, "-- Source Pins")

            Dim strVideoOutputPinName As String = Nothing

            DSUtil.GetVideoPin(SourceFilter, strVideoOutputPinName)

            Dim g As New SampleGrabber()
            Dim f As IBaseFilter = g
            Dim sg As ISampleGrabber = g
            hr = ifg2.AddFilter(sg, "SampleGrabber")
            If (hr <> S_OK) Then
                DirectShowLib.DsError.ThrowExceptionForHR(hr)
            End If

            DSUtil.DisplayPins(g, "-- Grabber Pins")

            ' Fixing the grabber's type to RGB24 video means every buffer the callback sees is
            ' packed 24-bit RGB, which is the layout of the writer input selected later.
            Dim mt As New DirectShowLib.AMMediaType
            mt.majorType = DirectShowLib.MediaType.Video
            mt.subType = DirectShowLib.MediaSubType.RGB24
            sg.SetMediaType(mt)

            ' The grabber keeps no copy of its own; BufferCB copies each frame into the callback's
            ' buffer.
            sg.SetBufferSamples(False)

            wVideoCallback = New VideoCallbackClass
            ' Mode 1 routes frames to BufferCB instead of SampleCB.
            sg.SetCallback(wVideoCallback, 1)


            Dim nullRenderer As New DirectShowLib.NullRenderer
            hr = ifg2.AddFilter(nullRenderer, "Null Renderer Video")
            DirectShowLib.DsError.ThrowExceptionForHR(hr)
            DSUtil.DisplayPins(nullRenderer, "-- Null renderer Pins")

            hr = DSUtil.ConnectFilters(ifg2, SourceFilter, strVideoOutputPinName, f, "Input")
            hr = DSUtil.ConnectFilters(ifg2, f, "Output", nullRenderer, "In")

            ' With no reference clock the graph delivers frames as fast as it can. Pacing then
            ' comes only from BufferCB blocking until the UI loop has written the previous frame.
            imedfilter.SetSyncSource(Nothing)
            iSeek = fg

            Dim caps As Integer
            hr = iSeek.GetCapabilities(caps)
            DirectShowLib.DsError.ThrowExceptionForHR(hr)
            Dim wdur As Long

            ' Duration is in 100 ns units, so 900,000,000 becomes 90 s. A zero duration switches
            ' the grabber to one-shot, so the graph halts after a single frame.
            If (caps And AMSeekingSeekingCapabilities.CanGetDuration) Then
                hr = iSeek.GetDuration(wdur)
                DirectShowLib.DsError.ThrowExceptionForHR(hr)
                wVideoCallback.Duration = wdur / 10000000.0
                If wdur = 0 Then sg.SetOneShot(True)
            Else
                ' hr is set before throwing so the catch returns a nonzero code, which
                ' WriteVideoFile treats as failure.
                hr = &H80040270
                Throw New Exception("Can't get duration of file")
            End If


            DSUtil.DisplayGraphFilters(ifg2, "-- Filters")


            ' The type read after connection carries the negotiated frame size and frame time, not
            ' the partial type that was requested.
            hr = sg.GetConnectedMediaType(mt)
            DirectShowLib.DsError.ThrowExceptionForHR(hr)

            Dim ih As New DirectShowLib.VideoInfoHeader()
            Marshal.PtrToStructure(mt.formatPtr, ih)
            wVideoCallback.srcWidth = ih.BmiHeader.Width
            ' A negative bitmap height marks a top-down frame, so Abs gives the row count and Flip
            ' records the row order for WriteCurrentBuffer and GetImage.
            wVideoCallback.srcHeight = Math.Abs(ih.BmiHeader.Height)
            wVideoCallback.AvgTimePerFrame = ih.AvgTimePerFrame


            If (ih.BmiHeader.Height < 0) Then
                wVideoCallback.Flip = True
            End If

            Return 0
        Catch ex As Exception
            Return hr
        End Try
       
    End Function


    ''' <summary>
    ''' Drives the whole encode: builds the graph, sets up the writer inputs and the audio writer,
    ''' then polls until both streams finish or the user cancels.
    ''' </summary>
    Protected Overrides Function WriteVideoFile() As Boolean
        If Me.listProfiles.SelectedItem Is Nothing Then
            MsgBox("Please select a profile", MsgBoxStyle.Exclamation, "WriteVideoFile")
            ' Nothing converts to False for this Boolean result.
            Return Nothing
        End If


        Dim hr As Integer

        ' The graph has to exist first, because building the profile uses the source frame size
        ' and frame time.
        hr = PrepareCallback(txtSourceVideo.Text)

        If (hr <> 0) Then
            Try
                DirectShowLib.DsError.ThrowExceptionForHR(hr)
            Catch Ex As Exception
                MsgBox(Ex.Message, MsgBoxStyle.Critical, "Error")
            End Try
            Return True
        End If


        Dim pWriter As IWMWriter

        WMUtils.WMCreateWriter(Nothing, pWriter)

        Dim wp As WMUtil.ProfileContainer
        wp = DirectCast(listProfiles.SelectedItem, WMUtil.ProfileContainer)

        Dim iProfile As IWMProfile

        ' A profile entry holds either XML text, which is turned into a profile sized to the
        ' source, or a ready-made profile object.
        If wp.XMLData <> "" Then
            iProfile = WMUtil.CreateNewProfile(wp.XMLData, wVideoCallback.srcWidth, wVideoCallback.srcHeight, wVideoCallback.AvgTimePerFrame)
        Else
            iProfile = wp.Profile
        End If

        pWriter.SetProfile(iProfile)

        ' Writer inputs are listed by input number. The first RGB24 video input and the first PCM
        ' audio input are chosen, and their indexes become the input numbers passed to
        ' WriteSample.
        Dim ConnectionList As List(Of IWMMediaProps)
        ConnectionList = GetProfileConnections(pWriter)

        Dim VideoIndex As Integer
        Dim AudioIndex As Integer

        Dim mVideo As WindowsMediaLib.Defs.AMMediaType
        Dim mAudio As WindowsMediaLib.Defs.AMMediaType
        mVideo = GetVideoRGB24Connection(ConnectionList, VideoIndex)
        mAudio = GetWavePCMConnection(ConnectionList, AudioIndex)


        Dim vih As WindowsMediaLib.Defs.VideoInfoHeader
        Dim wfx As WindowsMediaLib.Defs.WaveFormatEx

        vih = Util_GetVideoInfoHeader(mVideo)
        wfx = Util_GetWaveInfoHeader(mAudio)

        ' If the writer's video input differs from the source in frame time or size, the callback
        ' takes the profile's frame time. The input type is then rewritten to the size of the
        ' grabbed frames, so written frames match what the writer expects.
        If vih.AvgTimePerFrame <> wVideoCallback.AvgTimePerFrame OrElse _
            vih.SrcRect.Width <> wVideoCallback.srcWidth OrElse _
            vih.SrcRect.Height <> wVideoCallback.srcHeight Then

            wVideoCallback.AvgTimePerFrame = vih.AvgTimePerFrame
            vih.SrcRect.Width = wVideoCallback.srcWidth
            vih.SrcRect.Height = wVideoCallback.srcHeight
            vih.BmiHeader.Width = wVideoCallback.srcWidth
            vih.BmiHeader.Height = wVideoCallback.srcHeight
            ' The edited header has to be written back into the format block before SetMediaType;
            ' otherwise the writer input keeps the profile's original size.
            Marshal.StructureToPtr(vih, mVideo.formatPtr, True)
            ConnectionList(VideoIndex).SetMediaType(mVideo)

        End If

        ' The audio path copies 16-bit samples, so any other depth is only warned about and
        ' encoding continues.
        If (wfx.wBitsPerSample <> 16) Then
            MsgBox("Invalid profile BitsPerSample: " & CInt(wfx.wBitsPerSample), MsgBoxStyle.Exclamation, "WriteVideoFile")
        End If

        pWriter.SetOutputFilename(Me.txtOutputVideo.Text)
        wVideoCallback.pWMWriter = pWriter

        wVideoCallback.destWidth = vih.BmiHeader.Width
        wVideoCallback.destHeight = vih.BmiHeader.Height

        wVideoCallback.ConnectionIndex = VideoIndex

        AudioWriter = New AudioWriterClass
        AudioWriter.pWMWriter = pWriter
        AudioWriter.WaveFmt = wfx
        AudioWriter.ConnectionIndex = AudioIndex
        ' Receives the frame time after any profile override, so that each audio chunk spans
        ' exactly one video frame.
        AudioWriter.Init(txtSourceAudio.Text, wVideoCallback.AvgTimePerFrame)

        wVideoCallback.AudioWriter = AudioWriter

        Dim dDuration As Double
        ' The longer of the two streams sets the 100% point of the progress bar.
        If wVideoCallback.Duration > AudioWriter.Duration Then
            dDuration = wVideoCallback.Duration
        Else
            dDuration = AudioWriter.Duration
        End If


        Dim iAdvanced As IWMWriterAdvanced2
        iAdvanced = DirectCast(pWriter, IWMWriterAdvanced2)

        pWriter.BeginWriting()
        Me.ProgressBar1.Visible = True
        Me.ProgressBar1.Value = 0
        btnPreview.Enabled = True
        btnPreview.Visible = True
        tmrUpdatePreview.Enabled = True
        ' Starting at -100 delays the first DoEvents by 111 passes; after that it runs every 11
        ' passes.
        Dim CurCount As Integer = -100 'handle events n times
        hr = imc.Run()
        DirectShowLib.DsError.ThrowExceptionForHR(hr)
        CancelRender = False
        Dim VideoEnded As Boolean = False
        ' Once the stream has ended, SampleWaiting is forced True on every pass. The last grabbed
        ' frame is then written again, each time with one audio chunk, until the audio writer
        ' reports Finished. Clearing the flag afterwards releases BufferCB for the next frame.
        Do
            If wVideoCallback.SampleWaiting Or VideoEnded Then
                wVideoCallback.SampleWaiting = True
                wVideoCallback.WriteCurrentBuffer()
                wVideoCallback.SampleWaiting = False
            End If

            ' Latches the end of stream, so later passes keep padding even after the event has
            ' been consumed.
            VideoEnded = VideoEnded Or VideoStreamEnded()

            If (VideoEnded And AudioWriter.Finished) Then
                Me.ProgressBar1.Value = 100
                Dim st As WriterStatistics
                iAdvanced.GetStatistics(CType(VideoIndex, Short), st)
                Exit Do

            ElseIf CancelRender Then
                ' Lets the graph thread leave BufferCB, so Pause and Stop need not wait for it.
                wVideoCallback.Cancelled = True
                imc.Pause()
                Exit Do
            End If

            Dim curPercent As Integer
            ' For example, 45 s written of a 90 s total gives 50. The cap is needed because
            ' padding frames can carry CurPos past the duration.
            curPercent = CInt((wVideoCallback.CurPos / dDuration) * 100)
            If curPercent > 100 Then curPercent = 100
            Me.ProgressBar1.Value = curPercent


            CurCount += 1
            If CurCount > 10 Then
                Application.DoEvents()
                CurCount = 0
            End If
            System.Threading.Thread.Sleep(1)

        Loop
        ' The graph is stopped before the writer is closed; EndWriting finalizes the output file.
        imc.Stop()

        If Marshal.IsComObject(fg) Then Marshal.ReleaseComObject(fg)
        pWriter.EndWriting()
        Me.ProgressBar1.Visible = False
        tmrUpdatePreview.Enabled = False
        btnPreview.Visible = False
        Dim frm As frmEncodeFinished
        If Not CancelRender Then
            frm = New frmEncodeFinished
            frm.VideoFile = Me.txtOutputVideo.Text
            frm.Pars = Pars
            frm.ShowDialog(Me)
        Else
            MsgBox("Cancelled", MsgBoxStyle.Information, "Encode")
            Return True
        End If

        Return True

    End Function

    ''' <summary>
    ''' Takes at most one queued graph event without waiting and frees its parameters. Only a
    ''' completion event returns True; any other event is consumed and dropped, one per call.
    ''' </summary>
    Private Function VideoStreamEnded() As Boolean
        Dim evc As DirectShowLib.EventCode
        Dim hr As Integer
        Dim p1 As IntPtr
        Dim p2 As IntPtr

        hr = ime.GetEvent(evc, p1, p2, 0)
        If (hr = S_OK) Then
            If (evc = DirectShowLib.EventCode.Complete) Then
                ime.FreeEventParams(evc, p1, p2)
                Return True
            Else
                ime.FreeEventParams(evc, p1, p2)
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Copies the format block into a managed structure. Edits to the copy reach the media type
    ''' only through a later StructureToPtr.
    ''' </summary>
    Private Function Util_GetVideoInfoHeader(ByVal mt As WindowsMediaLib.Defs.AMMediaType) As WindowsMediaLib.Defs.VideoInfoHeader
        Dim vih As WindowsMediaLib.Defs.VideoInfoHeader
        vih = New WindowsMediaLib.Defs.VideoInfoHeader
        Marshal.PtrToStructure(mt.formatPtr, vih)
        Return vih
    End Function

    Private Function Util_GetWaveInfoHeader(ByVal mt As WindowsMediaLib.Defs.AMMediaType) As WindowsMediaLib.Defs.WaveFormatEx
        Dim wf As WindowsMediaLib.Defs.WaveFormatEx
        wf = New WindowsMediaLib.Defs.WaveFormatEx
        Marshal.PtrToStructure(mt.formatPtr, wf)


        Return wf
    End Function


    ''' <summary>
    ''' Returns one media-props object per writer input, in input-number order, so list positions
    ''' match writer input numbers.
    ''' </summary>
    Private Function GetProfileConnections(ByVal pWriter As IWMWriter) As List(Of IWMMediaProps)
        Dim ConnectionCount As Integer
        Dim ConnectionList As List(Of IWMMediaProps)

        ConnectionList = New List(Of IWMMediaProps)

        pWriter.GetInputCount(ConnectionCount)

        Dim i As Integer
        Dim cProps As IWMMediaProps

        For i = 0 To ConnectionCount - 1
            pWriter.GetInputProps(i, cProps)
            ConnectionList.Add(cProps)
        Next


        Return ConnectionList

    End Function

    ''' <summary>
    ''' Uses two calls: the first, with Nothing, reports the size the type needs, and the second
    ''' fills it. Returns the first VideoInfo RGB24 input, or Nothing with FoundIndex -1 when there
    ''' is none.
    ''' </summary>
    Private Function GetVideoRGB24Connection(ByVal wList As List(Of IWMMediaProps), ByRef FoundIndex As Integer) As WindowsMediaLib.Defs.AMMediaType

        Dim AmMedia As WindowsMediaLib.Defs.AMMediaType ' WindowsMediaLib.Defs

        Dim i As Integer
        Dim wProps As IWMMediaProps
        Dim NewSize As Integer

        For i = 0 To wList.Count - 1
            wProps = wList(i)
            AmMedia = New WindowsMediaLib.Defs.AMMediaType

            wProps.GetMediaType(Nothing, NewSize)
            AmMedia.formatSize = NewSize

            wProps.GetMediaType(AmMedia, NewSize)

            If (AmMedia.formatType = WindowsMediaLib.Defs.FormatType.VideoInfo AndAlso _
             AmMedia.subType = WindowsMediaLib.Defs.MediaSubType.RGB24) Then

                FoundIndex = i
                Return AmMedia
            End If
        Next
        FoundIndex = -1
        Return Nothing

    End Function

    ''' <summary>
    ''' Same search as the video version, matching a WaveEx PCM input instead; FoundIndex is -1 and
    ''' the result Nothing when no input matches.
    ''' </summary>
    Private Function GetWavePCMConnection(ByVal wList As List(Of IWMMediaProps), ByRef FoundIndex As Integer) As WindowsMediaLib.Defs.AMMediaType

        Dim AmMedia As WindowsMediaLib.Defs.AMMediaType ' WindowsMediaLib.Defs

        Dim i As Integer
        Dim wProps As IWMMediaProps
        Dim NewSize As Integer

        For i = 0 To wList.Count - 1
            wProps = wList(i)
            AmMedia = New WindowsMediaLib.Defs.AMMediaType

            wProps.GetMediaType(Nothing, NewSize)
            AmMedia.formatSize = NewSize

            wProps.GetMediaType(AmMedia, NewSize)

            If (AmMedia.formatType = WindowsMediaLib.Defs.FormatType.WaveEx AndAlso _
             AmMedia.subType = WindowsMediaLib.Defs.MediaSubType.PCM) Then

                FoundIndex = i
                Return AmMedia
            End If
        Next
        FoundIndex = -1
        Return Nothing

    End Function

    ''' <summary>
    ''' A single-slot handoff. BufferCB on the graph thread fills Buffer and raises SampleWaiting,
    ''' and WriteCurrentBuffer on the UI thread writes it out and clears the flag.
    ''' </summary>
    Private Class VideoCallbackClass
        Implements ISampleGrabberCB

        Public srcWidth As Integer
        Public srcHeight As Integer

        Public destWidth As Integer
        Public destHeight As Integer

        ''' <summary>
        ''' Frame time in 100 ns units, which is also the step by which CurSampleTime advances per
        ''' written frame.
        ''' </summary>
        Public AvgTimePerFrame As Integer

        ''' <summary>
        ''' Timestamp of the next frame written, counted from zero by whole frames rather than taken
        ''' from the graph's sample time, so the output timeline is uniform.
        ''' </summary>
        Public CurSampleTime As Long
        Public pWMWriter As IWMWriter
        Public ConnectionIndex As Integer

        Public AudioWriter As frmVideoMix3.AudioWriterClass

        Public Flip As Boolean = False
        Public Buffer() As Byte = New Byte(0) {}
        Public BufferSize As Integer

        Public Duration As Double

        Private PrevSampleTime As Double = -1000

        Public Lock As Object = New Object

        ''' <summary>
        ''' False until the first frame is copied, so GetImage returns Nothing before any frame has
        ''' arrived.
        ''' </summary>
        Private ValidPreviewSnap As Boolean

        ''' <summary>
        ''' Set by the UI loop on cancel; BufferCB then no longer waits for frames to be written.
        ''' </summary>
        Public Cancelled As Boolean

        Private PrevKeyFrame As Long = -1000000000

        ''' <summary>
        ''' Converts 100 ns units to seconds: 300,000,000 gives 30 s.
        ''' </summary>
        Public ReadOnly Property CurPos() As Double
            Get
                Return CurSampleTime / 10000000.0
            End Get
        End Property

        Dim wSampleWaiting As Boolean = False
        Public Property SampleWaiting() As Boolean
            Get
                SyncLock Lock
                    Return wSampleWaiting
                End SyncLock
            End Get
            Set(ByVal value As Boolean)
                SyncLock Lock
                    wSampleWaiting = value
                End SyncLock

            End Set
        End Property

        ''' <summary>
        ''' Blocks the graph thread while the previous frame is still unwritten. With no clock, this
        ''' wait is what paces decoding to writing. The flag is set through its field because Lock
        ''' is already held here.
        ''' </summary>
        Public Function BufferCB(ByVal SampleTime As Double, ByVal pBuffer As IntPtr, ByVal BufferLen As Integer) As Integer Implements DirectShowLib.ISampleGrabberCB.BufferCB

            While SampleWaiting And Not Cancelled
                System.Threading.Thread.Sleep(1)
            End While


            SyncLock Lock

                ' The array holds BufferLen+1 bytes, so its upper bound equals BufferLen when the
                ' size is unchanged. A 640x480 RGB24 frame of 921,600 bytes keeps a
                ' 921,601-element array.
                If Buffer.GetUpperBound(0) <> BufferLen Then
                    Buffer = New Byte(BufferLen) {}
                End If

                Marshal.Copy(pBuffer, Buffer, 0, BufferLen)
                Me.BufferSize = BufferLen
                ValidPreviewSnap = True

                wSampleWaiting = True

            End SyncLock

            Return 0

        End Function


        ''' <summary>
        ''' Does not take Lock. Buffer is left untouched during the copy because BufferCB stays
        ''' waiting while SampleWaiting is True. Each frame written is followed by exactly one audio
        ''' chunk, so both streams advance by the same frame time.
        ''' </summary>
        Public Sub WriteCurrentBuffer()

            If SampleWaiting Then
                Dim samp As INSSBuffer
                pWMWriter.AllocateSample(BufferSize, samp)


                Dim ptr As IntPtr
                samp.GetBuffer(ptr)

                ' The writer's input is bottom-up RGB24, so a top-down frame goes in last row first.
                If Flip Then
                    ' Bytes per row: 921,600 / 480 = 1,920, which is 640 pixels times 3 bytes.
                    ' Output row y is taken from source row srcHeight-1-y.
                    Dim Stride As Integer = BufferSize \ srcHeight
                    For y As Integer = 0 To srcHeight - 1
                        Marshal.Copy(Buffer, (srcHeight - 1 - y) * Stride, New IntPtr(ptr.ToInt64 + CLng(y) * Stride), Stride)
                    Next
                Else
                    Marshal.Copy(Buffer, 0, ptr, BufferSize)
                End If
                samp.SetLength(BufferSize)

                pWMWriter.WriteSample(ConnectionIndex, CurSampleTime, 0, samp)

                If Marshal.IsComObject(samp) Then Marshal.ReleaseComObject(samp)


                ' At 29.97 fps the step is about 333,667 units.
                CurSampleTime += AvgTimePerFrame

                AudioWriter.WriteCurSample()


            End If
        End Sub


        Public Function SampleCB(ByVal SampleTime As Double, ByVal pSample As DirectShowLib.IMediaSample) As Integer Implements DirectShowLib.ISampleGrabberCB.SampleCB
            'pass
            Return 0

        End Function


        ''' <summary>
        ''' Builds the preview while holding Lock, so BufferCB cannot replace Buffer mid-read. The
        ''' row size is taken as the buffer's upper bound divided by the height. Bottom-up frames
        ''' (Flip False) are mirrored vertically; top-down frames are used as they are.
        ''' </summary>
        Public Function GetImage() As Bitmap
            SyncLock Lock
                If ValidPreviewSnap Then

                    Dim pin As GCHandle = GCHandle.Alloc(Buffer, GCHandleType.Pinned)

                    Dim b As Bitmap = Util.BitmapFromRGB24(srcWidth, srcHeight, Buffer.GetUpperBound(0) \ srcHeight, pin.AddrOfPinnedObject)
                    If Not Flip Then
                        b.RotateFlip(RotateFlipType.RotateNoneFlipY)
                    End If
                    pin.Free()

                    Return b
                End If

            End SyncLock
            Return Nothing
        End Function

    End Class


    ''' <summary>
    ''' Decodes the audio file with Bass and writes one chunk per video frame. Rate conversion works
    ''' by stepping through source samples, and channel mapping handles mono and stereo in either
    ''' direction. When there is no decodable stream, each chunk is silence.
    ''' </summary>
    Private Class AudioWriterClass

        Public pWMWriter As IWMWriter
        Public ConnectionIndex As Integer
        Public WaveFmt As WindowsMediaLib.Defs.WaveFormatEx

        ''' <summary>
        ''' Output PCM bytes per video frame, a whole number of sample blocks.
        ''' </summary>
        Private BytesPerFrame As Integer
        Private CurSampleTime As Long
        ''' <summary>
        ''' Output sample frames written so far; used to seek the source when the two sample rates
        ''' differ.
        ''' </summary>
        Private CurSampleN As Long

        Private AvgTimePerFrame As Integer

        Private Buffer As Short() = New Short(0) {}
        Private tmpBuffer As Short() = New Short(0) {}

        Private stream As Integer
        Private ValidBass As Boolean

        Private StreamInfo As BassModule.BASS_CHANNELINFO
        ''' <summary>
        ''' Source rate over output rate, for example 48,000 / 44,100 ≈ 1.088; exactly 1 when they
        ''' match.
        ''' </summary>
        Private FreqFactor As Double
        Public Duration As Double
        Private wFinished As Boolean
        Public ReadOnly Property Finished() As Boolean
            Get
                ' With no decodable stream there is nothing to wait for; silence is written instead.
                Return wFinished OrElse stream = 0
            End Get
        End Property

        Private Sub InitBass()
            Dim ret As Integer
            ret = BassModule.BASS_Init(0, 44100, 0, 0, 0)

            If ret = 1 Then
                ValidBass = True
            ElseIf BassModule.BASS_ErrorGetCode = 14 Then 'already init
                ValidBass = True
            Else
                MsgBox("Error initializing audio decoder (bass)", MsgBoxStyle.Critical, "Error")

            End If

        End Sub

        ''' <summary>
        ''' Sizes one chunk from the frame time. At 44,100 Hz a sample lasts about 226.76 units, so
        ''' 333,667 / 226.76 ≈ 1,471.5, which rounds to 1,471 samples. With a block align of 4
        ''' (16-bit stereo) that is 5,884 bytes. When the stream cannot be opened, stream stays 0
        ''' and only silence is written.
        ''' </summary>
        Public Sub Init(ByVal SrcFile As String, ByVal AvgTimePerFrame As Integer)

            InitBass()

            Dim sPerSample As Double
            sPerSample = (1.0 / WaveFmt.nSamplesPerSec) * 10000000
            BytesPerFrame = CInt(AvgTimePerFrame / sPerSample)
            BytesPerFrame = BytesPerFrame * WaveFmt.nBlockAlign

            Me.AvgTimePerFrame = AvgTimePerFrame
            CurSampleN = 0

            If ValidBass Then
                stream = BassModule.BASS_StreamCreateFile(0, SrcFile, 0, 0, &H220000)
                If stream = 0 Then
                    ValidBass = False
                Else

                    BassModule.BASS_ChannelGetInfo(stream, StreamInfo)
                    FreqFactor = StreamInfo.freq / WaveFmt.nSamplesPerSec

                    Dim LenBytes As Long
                    Dim LenSeconds As Double
                    LenBytes = BassModule.BASS_ChannelGetLength(stream, 0)
                    LenSeconds = BassModule.BASS_ChannelBytes2Seconds(stream, LenBytes)

                    Duration = LenSeconds

                    Buffer = New Short(BytesPerFrame) {}

                End If

            Else
                ValidBass = False
            End If

        End Sub

        ''' <summary>
        ''' Writes one chunk at the same running timestamp as the video. In the example, 5,884 bytes
        ''' are filled from 2,942 shorts, and CurSampleN advances by 5,884 / 4 = 1,471.
        ''' </summary>
        Public Sub WriteCurSample()

            Dim CurSample As INSSBuffer
            pWMWriter.AllocateSample(BytesPerFrame, CurSample)
            Dim lpData As IntPtr
            CurSample.GetBuffer(lpData)
            If stream = 0 Then
                Marshal.Copy(New Byte(BytesPerFrame - 1) {}, 0, lpData, BytesPerFrame)
            Else
                BassPrepareBuffer()

                Marshal.Copy(Buffer, 0, lpData, CInt(BytesPerFrame / (WaveFmt.wBitsPerSample / 8)))
            End If

            CurSample.SetLength(BytesPerFrame)

            pWMWriter.WriteSample(ConnectionIndex, CurSampleTime, 0, CurSample)
            If Marshal.IsComObject(CurSample) Then Marshal.ReleaseComObject(CurSample)

            CurSampleTime += AvgTimePerFrame
            CurSampleN += BytesPerFrame / WaveFmt.nBlockAlign

        End Sub

       

        ''' <summary>
        ''' Fills Buffer with one chunk of interleaved output shorts taken from the source stream.
        ''' </summary>
        Private Sub BassPrepareBuffer()

            Static FirstTime As Integer = 0

            Dim SampleCount As Integer

            SampleCount = BytesPerFrame / WaveFmt.nBlockAlign

            Dim InternalSamples As Integer
            ' Source shorts needed for one chunk: 1,471 × 2 channels × 1.088 ≈ 3,202. The
            ' temporary buffer keeps 10 spare shorts on top.
            InternalSamples = CInt(SampleCount * StreamInfo.chans * FreqFactor)
            Dim ret As Integer


            If tmpBuffer.Count - 1 <> InternalSamples + 10 Then
                tmpBuffer = New Short(InternalSamples + 10) {}
            Else
                Array.Clear(tmpBuffer, 0, InternalSamples + 10)
            End If


            ' At equal rates the stream is read straight on. Otherwise it is first sought to the
            ' byte offset matching CurSampleN, with 2 bytes per short and the offset aligned down
            ' to a multiple of 4, so each chunk starts where the output timeline is.
            If FreqFactor = 1 Then
                ret = BassModule.BASS_ChannelGetData(stream, tmpBuffer, InternalSamples * 2)
            Else
                BassModule.BASS_ChannelSetPosition(stream, CLng(CurSampleN * StreamInfo.chans * 2 * FreqFactor) And &HFFFFFFFFFCL, 0)
                ret = BassModule.BASS_ChannelGetData(stream, tmpBuffer, ((InternalSamples * 2) + 10) And &HFFFFFFC)
            End If

            ' A -1 from the read marks the end of the stream, after which Finished turns True.
            If (ret = -1) Then
                wFinished = True
            End If

            Dim rDivider As Integer
            Dim wDivider As Integer
            Dim LeftChanR As Integer
            Dim RightChanL As Integer

            rDivider = 1
            wDivider = 1
            LeftChanR = 1
            RightChanL = 1

            ' Stereo source to mono output halves both samples of a pair and sums them. Mono
            ' source to stereo output copies the one sample into both channels. Matching layouts
            ' copy left and right across unchanged.
            If WaveFmt.nChannels = 1 Then
                If StreamInfo.chans = 2 Then
                    rDivider = 2
                    wDivider = 2
                    RightChanL = 1
                    LeftChanR = 0
                End If
            Else

                If StreamInfo.chans = 1 Then
                    RightChanL = 0
                End If
            End If

            Dim ModLen As Integer

            ' For a stereo source, clearing the low bit makes each index land on the left sample
            ' of a pair; a mono source keeps every index.
            ModLen = &HFFFFFFE

            If StreamInfo.chans = 1 Then
                ModLen = &HFFFFFFF
            End If

            Dim i As Integer
            Dim wT As Integer

            ' Each pass fills one output sample frame. For a stereo-to-stereo conversion at factor
            ' 1.088, the output frame i=4 reads source index CLng(2×2×1.088)=4, which is already
            ' even.
            For i = 0 To SampleCount * WaveFmt.nChannels Step WaveFmt.nChannels

                wT = CLng(i / WaveFmt.nChannels * StreamInfo.chans * FreqFactor) And ModLen

                Buffer(i) = CShort(Me.tmpBuffer(wT) \ wDivider)
                If LeftChanR = 0 Then
                    ' Mono output: the second half of the pair is added to the first.
                    Buffer(i) += CShort(Me.tmpBuffer(wT + RightChanL) \ rDivider)
                Else
                    Buffer(i + LeftChanR) = CShort(Me.tmpBuffer(wT + RightChanL) \ rDivider)
                End If

            Next

        End Sub


    End Class

	''' <summary>
	''' Hides controls this form does not use and turns the Preview button into Cancel, which stays
	''' hidden until writing starts.
	''' </summary>
	Private Sub frmVideoMix3_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		RadioButton2.Enabled = False
		GroupBox1.Visible = False
		btnPreview.Text = "Cancel"
		btnPreview.Visible = False
		InitializeComponent()
	End Sub

	''' <summary>
	''' Draws the latest grabbed frame at the top left, scaled to fit while keeping its shape. A
	''' 640x360 frame in a 320x240 box becomes 320x180. A 480x640 frame would need 426 rows, so it
	''' becomes 180x240 instead.
	''' </summary>
	Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
		If wVideoCallback Is Nothing Then Exit Sub

		Dim b As Bitmap
		b = wVideoCallback.GetImage()
		If Not b Is Nothing Then

			Dim g As Graphics
			g = Graphics.FromImage(b)

			Dim wWidth As Integer
			Dim wHeight As Integer

			wWidth = PictureBox1.Width
			wHeight = CInt(PictureBox1.Width / wVideoCallback.srcWidth * wVideoCallback.srcHeight)
			If wHeight > PictureBox1.Height Then
				wHeight = PictureBox1.Height
				wWidth = CInt(PictureBox1.Height / wVideoCallback.srcHeight * wVideoCallback.srcWidth)
			End If

			With e.Graphics()
				.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.High
				.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
				.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
				.DrawImage(b, New RectangleF(0, 0, wWidth, wHeight))
			End With

		End If

	End Sub

	''' <summary>
	''' The timer runs only during the write loop, where it repaints the preview with the newest
	''' frame.
	''' </summary>
	Private Sub tmrUpdatePreview_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrUpdatePreview.Tick
		PictureBox1.Invalidate()
	End Sub

	''' <summary>
	''' The button relabelled Cancel lands here; the write loop acts on the flag on its next pass,
	''' which DoEvents lets the click reach.
	''' </summary>
	Protected Overrides Function btnPreviewCall() As Boolean
		CancelRender = True
		Return True
	End Function

End Class
