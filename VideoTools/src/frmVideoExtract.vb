' Extracts JPEG thumbnails and a WAV audio track from a video file with DirectShow, on a form that
' shows progress and a live preview. Each extraction builds its own graph of source filter, sample
' grabber and null renderer, runs it without a clock, and polls graph events in a loop that also
' pumps the message queue. The video grabber passes RGB24 frames to VideoCallbackClass, which
' saves one scaled JPEG per interval and keeps a recent frame for the preview timer and paint
' handler. The audio grabber passes PCM buffers to AudioCallbackClass, which writes a RIFF/WAVE
' file and patches its size fields when disposed. Button1_Click runs frames first, then audio with
' the video's duration, and reports the outcome into the parameters object.
Imports System.Runtime.InteropServices
Imports DirectShowLib
Imports System.IO

Partial Public Class frmVideoExtract
    ''' <summary>
    ''' HRESULT success value; each call result is compared with it before DsError turns failures
    ''' into exceptions.
    ''' </summary>
    Private Const S_OK As Integer = 0
    ''' <summary>
    ''' Kept after VideoExtractFrames returns so Button1_Click can read Duration and LastShot, and
    ''' so the preview timer and Panel1_Paint can fetch frames while the graph runs.
    ''' </summary>
    Private wVideoCallback As VideoCallbackClass
    ''' <summary>
    ''' Replaced on every audio run; the setter of OutputFile on a new instance opens the output
    ''' file at once.
    ''' </summary>
    Private wAudioCallback As AudioCallbackClass

    ''' <summary>
    ''' Stays Nothing when LoadParameters is never called; every use below checks for that and falls
    ''' back to the form's text boxes and the callbacks' defaults.
    ''' </summary>
    Private vtPars As vtParameters

    ''' <summary>
    ''' Copies the extract options into the text boxes and keeps Pars, which frmVideoExtract_Shown
    ''' needs, so this must run before the form is shown for automatic start to happen.
    ''' </summary>
    Public Sub LoadParameters(ByVal Pars As vtParameters)
        With Pars.ExtractOptions
            txtSourceVideo.Text = .SourceVideo
            txtSnapshotsFolder.Text = .SnapshotsFolder
            txtAudioFile.Text = .OutputAudioFile
            If .ReadOnlyTextBoxes Then
                txtAudioFile.ReadOnly = True
                txtSnapshotsFolder.ReadOnly = True
                txtSourceVideo.ReadOnly = True
            End If
        End With
        Me.vtPars = Pars
    End Sub

#Region "video extract"
    ''' <summary>
    ''' Replaced by a fresh bitmap from GetImage on every paint of Panel1.
    ''' </summary>
    Private PreviewBitmap As Bitmap

    ''' <summary>
    ''' Returns 0 on success, or on failure the last HRESULT held in wRet, which Button1_Click turns
    ''' back into an exception to show its message. The snapshot interval comes from
    ''' VideoCallbackClass.FrameIntervalSecs, not from the FrameIntervalSecs argument.
    ''' </summary>
    Public Function VideoExtractFrames(ByVal wFile As String, ByVal OutputDir As String, ByVal FrameIntervalSecs As Double) As Integer

        Dim wRet As Integer
        Dim wfg As DirectShowLib.FilterGraph
        Dim fg As DirectShowLib.IFilterGraph2
        Dim mc As DirectShowLib.IMediaControl
        Dim me_ As DirectShowLib.IMediaEvent

        Try

            ' One FilterGraph COM object; each assignment to another interface variable is a COM
            ' interface query on that same graph.
            wfg = New DirectShowLib.FilterGraph()
            fg = wfg
            Dim mf As DirectShowLib.IMediaFilter = wfg
            mc = wfg
            me_ = wfg

            'load selected source file
            Dim wSourceFilter As DirectShowLib.IBaseFilter
            ' The source filter for the file is created and added here; wSourceFilter receives it
            ' for pin lookup and connection.
            wRet = fg.AddSourceFilter(wFile, "Source video", wSourceFilter)
            DirectShowLib.DsError.ThrowExceptionForHR(wRet)

            DSUtil.DisplayPins(wSourceFilter, "-- Source Pins")

            'find and select video output
            Dim wVideoOutputPin As String
            ' The output pin name found here is what the first ConnectFilters call uses as the
            ' source pin.
            DSUtil.GetVideoPin(wSourceFilter, wVideoOutputPin)

            'sample grabber
            Dim GrabberO As New DirectShowLib.SampleGrabber()
            Dim g As DirectShowLib.IBaseFilter = GrabberO
            Dim sg As DirectShowLib.ISampleGrabber = GrabberO

            wRet = fg.AddFilter(sg, "SampleGrabber")
            If wRet <> S_OK Then
                DirectShowLib.DsError.ThrowExceptionForHR(wRet)
            End If

            DSUtil.DisplayPins(g, "-- Grabber Pins")

            'set grabbing format
            Dim wMediaType As New DirectShowLib.AMMediaType
            ' Requesting Video/RGB24 makes the graph supply uncompressed 24-bit pixels, which is
            ' the layout Util.BitmapFromRGB24 is fed in the callback.
            wMediaType.majorType = DirectShowLib.MediaType.Video
            wMediaType.subType = DirectShowLib.MediaSubType.RGB24

            sg.SetMediaType(wMediaType)
            ' With buffering off the grabber keeps no copy of its own, so frames reach this code
            ' only through the callback.
            sg.SetBufferSamples(False)

            wVideoCallback = New VideoCallbackClass
            wVideoCallback.SavePath = OutputDir
            ' Mode 1 selects BufferCB, so the callback gets a raw pointer and length per sample
            ' rather than the IMediaSample passed to SampleCB.
            sg.SetCallback(wVideoCallback, 1)

            ' Without parameters FilePrefix stays Nothing, and VB string concatenation treats it
            ' as empty, so snapshot names are just the shot number.
            If Not vtPars Is Nothing Then
                wVideoCallback.FilePrefix = vtPars.ExtractOptions.SnapFilesPrefix
            End If
            'null renderer
            Dim NullRendererO As New DirectShowLib.NullRenderer
            ' The null renderer pulls samples through the grabber to the end of the graph without
            ' displaying them.
            wRet = fg.AddFilter(NullRendererO, "Null Renderer Video")
            DirectShowLib.DsError.ThrowExceptionForHR(wRet)

            DSUtil.DisplayPins(NullRendererO, "-- Null renderer Pins")

            'connect all
            wRet = DSUtil.ConnectFilters(fg, wSourceFilter, wVideoOutputPin, g, "Input")
            ' Grabber "Output" to renderer "In" completes the chain, after which
            ' GetConnectedMediaType can report the negotiated format.
            wRet = DSUtil.ConnectFilters(fg, g, "Output", NullRendererO, "In")

            'don't sync to any clock
            mf.SetSyncSource(Nothing)

            'get graphbuilder media seeking interface
            Dim MediaSeeking As DirectShowLib.IMediaSeeking = CType(wfg, DirectShowLib.IMediaSeeking)

            ' The duration check below stops the run before it starts, because the progress
            ' percentage and Button1_Click's audio step both divide by or depend on Duration.
            Dim iCaps As DirectShowLib.AMSeekingSeekingCapabilities

            Dim wDuration As Long       'from DirectShow: REFERENCE_TIME,64-bit integer that contains time in 100 nanosecond units

            wRet = MediaSeeking.GetCapabilities(iCaps)
            DirectShowLib.DsError.ThrowExceptionForHR(wRet)

            ' The capability flags are tested bitwise; any non-zero result counts as true.
            If (iCaps And DirectShowLib.AMSeekingSeekingCapabilities.CanGetDuration) Then

                wRet = MediaSeeking.GetDuration(wDuration)
                DirectShowLib.DsError.ThrowExceptionForHR(wRet)

                ' Example: a REFERENCE_TIME duration of 1,200,000,000 becomes 120 seconds here.
                wVideoCallback.Duration = wDuration / 10000000     'seconds


            Else

                ' Only wRet is set before throwing, so the Catch below returns this value to the
                ' caller.
                wRet = -2147220880          '0x800E0170, 'NoTimeAvailable' from WMF sdk
                Throw New System.Exception("Can't get duration of file")
            End If

            DSUtil.DisplayGraphFilters(fg, "-- Filters")

            ' Overwrites wMediaType with the full negotiated type, whose formatPtr points to a
            ' VIDEOINFOHEADER holding the real frame size.
            wRet = sg.GetConnectedMediaType(wMediaType)
            DirectShowLib.DsError.ThrowExceptionForHR(wRet)

            ' Filled from unmanaged memory so Width, Height and the row order come from the format
            ' actually connected, not the partial type requested.
            Dim MediaHeader As New DirectShowLib.VideoInfoHeader()
            System.Runtime.InteropServices.Marshal.PtrToStructure(wMediaType.formatPtr, MediaHeader)

            ' These dimensions are needed before Run, because BufferCB builds bitmaps from them on
            ' the first sample.
            wVideoCallback.Width = MediaHeader.BmiHeader.Width
            ' A negative height marks a top-down bitmap; the callback flips bottom-up frames
            ' itself, so Flip records that no flip is needed.
            wVideoCallback.Height = Math.Abs(MediaHeader.BmiHeader.Height)
            If MediaHeader.BmiHeader.Height < 0 Then
                wVideoCallback.Flip = True
            End If

            ' From here samples start arriving on the graph's streaming thread, while this loop
            ' keeps the UI thread busy polling.
            wRet = mc.Run()
            DirectShowLib.DsError.ThrowExceptionForHR(wRet)

            Dim StartTime As Integer = Environment.TickCount

            ' The timer only ticks because Application.DoEvents in the loop processes the message
            ' queue.
            tmrUpdatePreview.Enabled = True
            ' The only normal exit is the Complete event; an exception from inside the loop leaves
            ' through the Catch.
            Do While True
                Dim wEC As DirectShowLib.EventCode
                Dim p1, p2 As IntPtr

                ' A timeout of 0 returns at once; any result other than S_OK means no event was
                ' waiting, and the loop just updates progress.
                wRet = me_.GetEvent(wEC, p1, p2, 0)
                If wRet = S_OK Then
                    If wEC = EventCode.Complete Then
                        ProgressBarVideo.Value = 100
                        me_.FreeEventParams(wEC, p1, p2)
                        Exit Do
                    Else
                        me_.FreeEventParams(wEC, p1, p2)
                    End If
                End If

                ' CurPos is the latest sample time in seconds; example: 30 of 120 seconds gives
                ' 25, and values past the end are capped at 100.
                Dim wPerc As Integer = CInt(wVideoCallback.CurPos / wVideoCallback.Duration * 100)
                If wPerc > 100 Then
                    wPerc = 100
                End If
                ProgressBarVideo.Value = wPerc

                ' Pumping messages here repaints the progress bar and preview, and also lets the
                ' user click other controls while the graph runs.
                Application.DoEvents()
                System.Threading.Thread.Sleep(10)
            Loop
            tmrUpdatePreview.Enabled = False
            VideoExtractFrames = 0
        Catch ex As Exception
            ' wRet holds the result of the last call that set it, which for a DsError failure is
            ' the failing HRESULT.
            VideoExtractFrames = wRet
        End Try

        'cleaning up
        mc.Stop()
        ' Stopping and releasing the graph happens after both success and failure, so no graph
        ' outlives the call.
        If Marshal.IsComObject(wfg) Then Marshal.ReleaseComObject(wfg)

    End Function

#End Region

#Region "audio extract"
    ''' <summary>
    ''' Returns 0 on success or the last HRESULT held on failure. An AudioDuration of 0 makes the
    ''' method read the duration from the graph; any other value is used as the length, in seconds,
    ''' for progress only.
    ''' </summary>
    Public Function VideoExtractAudio(ByVal wFile As String, ByVal OutputFile As String, ByVal AudioDuration As Double) As Integer
        Dim wRet As Integer
        Dim wfg As DirectShowLib.FilterGraph
        Dim fg As DirectShowLib.IFilterGraph2
        Dim mc As DirectShowLib.IMediaControl
        Dim me_ As DirectShowLib.IMediaEvent

        Try

            ' Same graph layout as VideoExtractFrames, built on a separate graph, so the file is
            ' decoded a second time for its audio.
            wfg = New DirectShowLib.FilterGraph()
            fg = wfg
            Dim mf As DirectShowLib.IMediaFilter = wfg
            mc = wfg
            me_ = wfg

            'load selected source file
            Dim wSourceFilter As DirectShowLib.IBaseFilter
            wRet = fg.AddSourceFilter(wFile, "Source video", wSourceFilter)
            DirectShowLib.DsError.ThrowExceptionForHR(wRet)

            DSUtil.DisplayPins(wSourceFilter, "-- Source Pins")

            'find and select audio output
            Dim wAudioOutputPin As String
            ' The pin name found here becomes the source pin of the first connection below.
            DSUtil.GetAudioPin(wSourceFilter, wAudioOutputPin)

            'sample grabber
            Dim GrabberA As New DirectShowLib.SampleGrabber()
            Dim g As DirectShowLib.IBaseFilter = GrabberA
            Dim sg As DirectShowLib.ISampleGrabber = GrabberA

            ' The result of AddFilter is compared but no branch acts on it, so a failure here
            ' shows up only at the connection step.
            If fg.AddFilter(sg, "SampleGrabber") <> S_OK Then
            End If

            DSUtil.DisplayPins(g, "-- Grabber Pins")

            'set grabbing format
            Dim wMediaType As New DirectShowLib.AMMediaType
            ' Requesting Audio/PCM makes the graph deliver uncompressed samples; their bit depth
            ' and channel count come from the negotiated format read later.
            wMediaType.majorType = DirectShowLib.MediaType.Audio
            wMediaType.subType = DirectShowLib.MediaSubType.PCM

            sg.SetMediaType(wMediaType)
            sg.SetBufferSamples(False)

            ' OutputFile creates the file as soon as it is set, so this run's output is opened
            ' before the graph is connected.
            wAudioCallback = New AudioCallbackClass
            wAudioCallback.OutputFile = OutputFile
            ' Mode 1 selects BufferCB, which receives each decoded audio buffer as a pointer and
            ' byte count.
            sg.SetCallback(wAudioCallback, 1)


            'null renderer
            Dim NullRendererO As New DirectShowLib.NullRenderer
            wRet = fg.AddFilter(NullRendererO, "Null Renderer Audio")
            DirectShowLib.DsError.ThrowExceptionForHR(wRet)

            DSUtil.DisplayPins(NullRendererO, "-- Null renderer Pins")

            'connect all
            wRet = DSUtil.ConnectFilters(fg, wSourceFilter, wAudioOutputPin, g, "Input")
            ' Unlike the video path, both connection results are checked, so an unconnectable
            ' audio pin fails here.
            DirectShowLib.DsError.ThrowExceptionForHR(wRet)

            wRet = DSUtil.ConnectFilters(fg, g, "Output", NullRendererO, "In")
            DirectShowLib.DsError.ThrowExceptionForHR(wRet)


            'don't sync to any clock
            mf.SetSyncSource(Nothing)

            DSUtil.DisplayGraphFilters(fg, "-- Filters")


            ' The connected type's formatPtr points to a WAVEFORMATEX, which is copied into
            ' MediaHeader below.
            wRet = sg.GetConnectedMediaType(wMediaType)
            DirectShowLib.DsError.ThrowExceptionForHR(wRet)

            Dim MediaHeader As New DirectShowLib.WaveFormatEx
            System.Runtime.InteropServices.Marshal.PtrToStructure(wMediaType.formatPtr, MediaHeader)
            ' Format must be set before Run, because BufferCB reads it for every buffer and
            ' WriteHeader reads it once on the first.
            wAudioCallback.Format = MediaHeader

            ' Unsupported formats get one rescue attempt: more than two channels are reduced to
            ' two by editing Format in place.
            If Not wAudioCallback.FormatSupported Then
                With wAudioCallback.Format
                    ' Example: six 16-bit channels have nBlockAlign 12; the new Format has 2
                    ' channels, nBlockAlign 12 / 6 * 2 = 4, and nAvgBytesPerSec scaled the same
                    ' way.
                    If .nChannels > 2 Then
                        Dim Multiplier As Integer = .nChannels
                        ' The original frame size is stored before Format changes, since BufferCB
                        ' needs both sizes to cut each frame to its first two channels.
                        wAudioCallback.SourceBlockAlign = .nBlockAlign
                        .nChannels = 2
                        .nAvgBytesPerSec = CInt(.nAvgBytesPerSec / Multiplier * 2)
                        .nBlockAlign = CShort(.nBlockAlign / Multiplier * 2)
                    End If
                End With

                ' Still unsupported means a format tag outside the accepted set; the run fails
                ' with this HRESULT before the graph starts.
                If Not wAudioCallback.FormatSupported Then
                    wRet = -2147220945
                    DirectShowLib.DsError.ThrowExceptionForHR(wRet)
                End If

            End If

            'get audio duration if not yet
            If AudioDuration = 0 Then
                ' Get the IMediaSeeking for the overall graph.  IMediaSeeking 
                ' has methods to get the duration of the file.

                Dim MediaSeeking As DirectShowLib.IMediaSeeking = CType(wfg, DirectShowLib.IMediaSeeking)

                ' The duration is fetched only when the caller passed 0, as Button1_Click does
                ' when no video pass ran.
                Dim iCaps As DirectShowLib.AMSeekingSeekingCapabilities

                Dim wDuration As Long       'from DirectShow: REFERENCE_TIME, 64-bit integer that contains time in 100 nanosecond units

                wRet = MediaSeeking.GetCapabilities(iCaps)
                DirectShowLib.DsError.ThrowExceptionForHR(wRet)

                If (iCaps And DirectShowLib.AMSeekingSeekingCapabilities.CanGetDuration) Then

                    wRet = MediaSeeking.GetDuration(wDuration)

                    DirectShowLib.DsError.ThrowExceptionForHR(wRet)

                    ' Example: 600,000,000 units of 100 ns become 60 seconds here.
                    AudioDuration = wDuration / 10000000     'seconds


                Else

                    wRet = -2147220880          '0x800E0170, 'NoTimeAvailable' from WMF sdk
                    Throw New System.Exception("Can't get duration of file")
                End If

            End If

            ' The header is not written yet; the first BufferCB call writes it from the Format
            ' prepared above.
            wRet = mc.Run()
            DirectShowLib.DsError.ThrowExceptionForHR(wRet)

            Dim StartTime As Integer = Environment.TickCount

            ' The preview timer is enabled here too, but tmrUpdatePreview_Tick only repaints from
            ' wVideoCallback.
            tmrUpdatePreview.Enabled = True
            Do While True
                Dim wEC As DirectShowLib.EventCode
                Dim p1, p2 As IntPtr

                ' Zero timeout: the call returns at once, and only an S_OK result carries an event
                ' that must then be freed.
                wRet = me_.GetEvent(wEC, p1, p2, 0)
                If wRet = S_OK Then
                    If wEC = EventCode.Complete Then
                        ProgressBarAudio.Value = 100
                        me_.FreeEventParams(wEC, p1, p2)
                        Exit Do
                    Else
                        me_.FreeEventParams(wEC, p1, p2)
                    End If
                End If

                ' Progress uses the callback's latest sample time against AudioDuration; example:
                ' 45 of 60 seconds gives 75.
                Dim wPerc As Integer = CInt(wAudioCallback.CurPos / AudioDuration * 100)
                If wPerc > 100 Then
                    wPerc = 100
                End If
                ProgressBarAudio.Value = wPerc

                Application.DoEvents()
                System.Threading.Thread.Sleep(10)

            Loop
            tmrUpdatePreview.Enabled = False

            ' Disposing closes the file and writes the final data and RIFF sizes; without it the
            ' WAV header keeps zero placeholders.
            wAudioCallback.Dispose()

            VideoExtractAudio = 0
        Catch ex As Exception
            ' wRet is the last HRESULT stored, such as the failing one passed to DsError or the
            ' value set before a duration exception.
            VideoExtractAudio = wRet
        End Try

        'cleaning up
        mc.Stop()
        ' After a failure the callback may still hold the output file open; after success this
        ' does nothing.
        If wAudioCallback IsNot Nothing Then wAudioCallback.Dispose()
        ' Runs on success and failure alike, after the callback has closed the file.
        If Marshal.IsComObject(wfg) Then Marshal.ReleaseComObject(wfg)

    End Function

    ''' <summary>
    ''' Receives PCM buffers from the grabber and writes them to a WAV file: 16-bit and lower data
    ''' is copied as is, deeper integer samples become 32-bit floats, and Dispose patches the size
    ''' fields.
    ''' </summary>
    Private Class AudioCallbackClass
        Implements DirectShowLib.ISampleGrabberCB
        Implements IDisposable

        ''' <summary>
        ''' wFormatTag values; FormatSupported accepts 1 to 3 and BufferCB and WriteHeader choose
        ''' the float path by tag and bit depth.
        ''' </summary>
        Private Const WAVE_FORMAT_UNKNOWN = 0
        Private Const WAVE_FORMAT_PCM = 1
        Private Const WAVE_FORMAT_ADPCM = 2
        Private Const WAVE_FORMAT_IEEE_FLOAT = 3

        ''' <summary>
        ''' Five 4-byte fields, 20 bytes in all; WriteHeader places the format record right after
        ''' it.
        ''' </summary>
        Private Structure WAVRIFF_FileHeader
            Dim lRiff As Integer
            ' sign 'RIFF'
            Dim lFileSize As Integer
            ' Size
            Dim lWave As Integer
            ' sign 'WAVE'
            Dim lFormat As Integer ' sign 'fmt '
            Dim lFormatLength As Integer
            ' Format record size
        End Structure

        ''' <summary>
        ''' The 16-byte format record written after the RIFF header; Len of this structure also
        ''' fills lFormatLength.
        ''' </summary>
        Private Structure WavFile_Header
            Dim wCompFormatTag As Short
            Dim nChannels As Short
            Dim nSamplesPerSec As Integer
            Dim nAvgBytesPerSec As Integer
            Dim nBlockAlign As Short
            Dim wBitsPerSample As Short
        End Structure

        ''' <summary>
        ''' Scratch buffers reused across calls and grown on demand; ByteArray starts with 101
        ''' bytes.
        ''' </summary>
        Private ByteArray(100) As Byte
        ''' <summary>
        ''' Receives the float samples as bytes before they are written.
        ''' </summary>
        Private ByteArray2(100) As Byte
        ''' <summary>
        ''' Float form of deeper integer samples; grown together with IntArray and ByteArray2.
        ''' </summary>
        Private FloatArray(100) As Single
        ''' <summary>
        ''' Holds 32-bit integer samples, and in CloseFile a single size value converted to bytes.
        ''' </summary>
        Private IntArray(100) As Integer 'Int32

        ''' <summary>
        ''' Nothing until OutputFile is set and again after CloseFile; BufferCB writes nothing while
        ''' it is Nothing.
        ''' </summary>
        Private wStream As FileStream
        ''' <summary>
        ''' Makes WriteHeader run only once, on the first buffer.
        ''' </summary>
        Private HeaderWriten As Boolean
        ''' <summary>
        ''' Stream position of the data chunk's size field; 40 after WriteHeader, since 20 + 16
        ''' bytes of headers plus 4 bytes of "data" come before it.
        ''' </summary>
        Private wStream_DataSizeOffset As Integer
        ''' <summary>
        ''' Counts payload bytes written after the header; CloseFile stores it as the data chunk
        ''' size.
        ''' </summary>
        Private TotalBytesWritten As Integer
        Private wOutputFile As String

        ''' <summary>
        ''' Latest sample time in seconds, read by the polling loop for progress.
        ''' </summary>
        Public CurPos As Double

        ''' <summary>
        ''' The setter opens the file only when no stream exists, so only the first value assigned
        ''' to an instance takes effect.
        ''' </summary>
        Public Property OutputFile() As String
            Get
                Return wOutputFile
            End Get
            Set(ByVal value As String)

                If wStream Is Nothing Then
                    wOutputFile = value
                    ' FileMode.Create replaces any existing file of that name.
                    wStream = New FileStream(wOutputFile, FileMode.Create)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Called on the streaming thread for each audio buffer; any reshaping (channel cut, float
        ''' conversion) happens in ByteArray before writing.
        ''' </summary>
        Public Function BufferCB(ByVal SampleTime As Double, ByVal pBuffer As System.IntPtr, ByVal BufferLen As Integer) As Integer _
            Implements DirectShowLib.ISampleGrabberCB.BufferCB

            ' Buffers arriving after Dispose, or before any file was set, are dropped.
            If wStream Is Nothing Then
                Exit Function
            End If

            CurPos = SampleTime
            Dim wSampleSecs As Double = BufferLen / Me.Format.nAvgBytesPerSec

            ' The header needs Format, so writing it here uses the format after any channel
            ' rescaling.
            If Not HeaderWriten Then
                WriteHeader()
                HeaderWriten = True
            End If


            'write samples
            If BufferLen > ByteArray.GetUpperBound(0) Then
                ' The extra 1000 bytes leave room so slightly larger later buffers don't resize
                ' again.
                ReDim ByteArray(BufferLen + 1000)
            End If
            ' The raw buffer is copied into managed memory before any rewriting.
            Marshal.Copy(pBuffer, ByteArray, 0, BufferLen)
            ' A source with more than two channels keeps only the first two of each frame, as the
            ' rescaled format record declares.
            If SourceBlockAlign > Me.Format.nBlockAlign Then
                ' Frames are packed in place toward the start; example: 1200 bytes at
                ' SourceBlockAlign 12 are 100 frames, each keeping its first 4 bytes, so BufferLen
                ' becomes 400.
                For Frame As Integer = 0 To BufferLen \ SourceBlockAlign - 1
                    Buffer.BlockCopy(ByteArray, Frame * SourceBlockAlign, ByteArray, Frame * Me.Format.nBlockAlign, Me.Format.nBlockAlign)
                Next
                ' Any partial frame at the end is dropped by the integer division.
                BufferLen = (BufferLen \ SourceBlockAlign) * Me.Format.nBlockAlign
            End If

            ' Deeper-than-16-bit data is written as 32-bit float, matching the IEEE float tag
            ' WriteHeader chooses for the same case.
            If Me.Format.wBitsPerSample > 16 Then
                ' Data that is already float passes through unchanged.
                If Me.Format.wFormatTag = WAVE_FORMAT_IEEE_FLOAT Then
                    wStream.Write(ByteArray, 0, BufferLen)
                    TotalBytesWritten += BufferLen
                Else
                    ' Sample count from bytes per sample; example: 3000 bytes of 24-bit data are
                    ' 1000 samples.
                    Dim wSampleCount As Integer = CInt(BufferLen / (Me.Format.wBitsPerSample \ 8))
                    Dim i As Integer
                    ' All three arrays are grown together so each can hold the samples of this
                    ' buffer.
                    If wSampleCount > FloatArray.GetUpperBound(0) Then
                        ReDim FloatArray(wSampleCount + 100)
                        ReDim IntArray(wSampleCount + 100)

                        ' Four bytes per float sample, plus slack.
                        ReDim ByteArray2(wSampleCount * 4 + 100)
                    End If
                    Dim ByteOffset As Integer
                    ' Only 24 and 32-bit integer samples are converted; other depths above 16
                    ' raise an exception on the streaming thread.
                    If Me.Format.wBitsPerSample = 24 Then
                        Dim iVal As Integer
                        For i = 0 To wSampleCount - 1
                            ' Three little-endian bytes form an unsigned 24-bit value, from 0 to
                            ' 16777215.
                            iVal = CInt(ByteArray(ByteOffset) + ByteArray(ByteOffset + 1) * 256 + ByteArray(ByteOffset + 2) * 256 * 256)
                            ' Values with the top bit set are negative; example: 16777215 becomes
                            ' -1 after subtracting 16777216.
                            If iVal > 8388607 Then
                                iVal = -16777216 + iVal
                            End If
                            ' Scales to about -1 to +1; example: 4194304 becomes 0.5.
                            FloatArray(i) = CSng(iVal / 8388608)
                            ByteOffset += 3
                        Next

                        ' Buffer.BlockCopy reinterprets the floats as their raw bytes, four per
                        ' sample.
                        Buffer.BlockCopy(FloatArray, 0, ByteArray2, 0, wSampleCount * 4)
                        wStream.Write(ByteArray2, 0, wSampleCount * 4)
                        TotalBytesWritten += wSampleCount * 4

                    ElseIf Me.Format.wBitsPerSample = 32 Then

                        ' Reinterprets the little-endian bytes as 32-bit integers in one copy.
                        Buffer.BlockCopy(ByteArray, 0, IntArray, 0, BufferLen)

                        For i = 0 To wSampleCount - 1
                            ' Dividing by 2^31 maps the full integer range onto -1 to just under
                            ' +1.
                            FloatArray(i) = CSng((IntArray(i) / 2147483648))
                        Next

                        Buffer.BlockCopy(FloatArray, 0, ByteArray2, 0, wSampleCount * 4)
                        wStream.Write(ByteArray2, 0, wSampleCount * 4)
                        TotalBytesWritten += wSampleCount * 4

                    Else
                        Throw New System.Exception("Sample format not supported")
                    End If

                End If

            Else
                ' Samples of 16 bits or fewer are copied unchanged.
                wStream.Write(ByteArray, 0, BufferLen)
                TotalBytesWritten += BufferLen
            End If

        End Function

        ''' <summary>
        ''' Writes a 44-byte header: RIFF header, format record, "data" tag and a zero size
        ''' placeholder that CloseFile fills in later.
        ''' </summary>
        Private Sub WriteHeader()

            ' lFileSize stays 0 here; CloseFile rewrites it once the final length is known.
            Dim wHeader As New WAVRIFF_FileHeader
            With wHeader
                .lRiff = 1179011410                 'sign RIFF
                .lFileSize = 0                      'size
                .lWave = 1163280727                 'sign WAVE
                .lFormat = 544501094                'sign fmt with space
                ' Len of the structure gives 16, the sum of its field sizes.
                .lFormatLength = Len(New WavFile_Header)   'size
            End With

            'set info
            Dim wFormat As New WavFile_Header
            ' The record describes the output data, not the source: 32-bit float above 16 bits,
            ' otherwise 16-bit PCM.
            With wFormat
                .nChannels = Me.Format.nChannels
                If Me.Format.wBitsPerSample > 16 Then
                    .wBitsPerSample = 32
                    .wCompFormatTag = WAVE_FORMAT_IEEE_FLOAT
                Else
                    .wBitsPerSample = 16
                    .wCompFormatTag = WAVE_FORMAT_PCM
                End If

                ' Example: 16-bit stereo gives nBlockAlign 4, and at 44100 samples per second
                ' nAvgBytesPerSec is 176400.
                .nBlockAlign = CShort(.wBitsPerSample / 8 * .nChannels)
                .nSamplesPerSec = Me.Format.nSamplesPerSec
                .nAvgBytesPerSec = .nSamplesPerSec * .nBlockAlign
            End With

            'write
            Dim pBuffer As IntPtr = Marshal.AllocHGlobal(100)
            ' The format record starts right after the 20-byte RIFF header.
            Dim BufferOffset As Integer = Len(wHeader)
            ' Both structures are marshalled into one unmanaged block so their bytes sit back to
            ' back.
            Marshal.StructureToPtr(wHeader, pBuffer, True)
            Marshal.StructureToPtr(wFormat, CType(pBuffer.ToInt64 + BufferOffset, IntPtr), True)

            ' 36: the offset of the "data" tag.
            BufferOffset = Len(wHeader) + Len(wFormat)
            Marshal.WriteInt32(pBuffer, BufferOffset, &H61746164)       'word sign data 

            ' A fresh zeroed array, so the four bytes after the tag, which Marshal.Copy does not
            ' fill, are written as a zero size.
            Dim HeaderBuffer(100) As Byte
            ' Copies 40 bytes; the size placeholder after them stays zero.
            Marshal.Copy(pBuffer, HeaderBuffer, 0, BufferOffset + 4)
            ' Writes 44 bytes, leaving the stream positioned at the first sample.
            wStream.Write(HeaderBuffer, 0, BufferOffset + 8)

            'remember this offset to write data size when closing
            wStream_DataSizeOffset = CInt(wStream.Position - 4)
            ' The unmanaged block is freed only after its bytes were copied out.
            Marshal.FreeHGlobal(pBuffer)

        End Sub

        ''' <summary>
        ''' Not used here, because the grabber was set to mode 1, which calls BufferCB.
        ''' </summary>
        Public Function SampleCB(ByVal SampleTime As Double, ByVal pSample As DirectShowLib.IMediaSample) As Integer _
            Implements DirectShowLib.ISampleGrabberCB.SampleCB

            Debug.Print("callback sample")

        End Function


        ''' <summary>
        ''' Patches the two size fields, then closes the stream; example: 1000 data bytes give a
        ''' 1044-byte file, data size 1000 and RIFF size 1036.
        ''' </summary>
        Private Sub CloseFile()
            If Not wStream Is Nothing Then
                ' Seeks back over the written data to the data chunk's size field.
                wStream.Position = wStream_DataSizeOffset
                IntArray(0) = TotalBytesWritten
                Buffer.BlockCopy(IntArray, 0, ByteArray, 0, 4)
                wStream.Write(ByteArray, 0, 4)
                ' Offset 4 is the RIFF size, which counts everything after the first 8 bytes.
                wStream.Position = 4
                Dim TotalSize As Integer = CInt(wStream.Length - 8)
                IntArray(0) = TotalSize
                Buffer.BlockCopy(IntArray, 0, ByteArray, 0, 4)
                wStream.Write(ByteArray, 0, 4)
                wStream.Close()
                wStream = Nothing
            End If
        End Sub


        ''' <summary>
        ''' True only for a non-null Format with tag 1 to 3 or -2 and at most two channels; every
        ''' other path falls through and returns False.
        ''' </summary>
        Public Function FormatSupported() As Boolean
            If Me.Format Is Nothing Then
                Return False
            End If

            If (Me.Format.wFormatTag >= WAVE_FORMAT_PCM And Me.Format.wFormatTag <= WAVE_FORMAT_IEEE_FLOAT) Or _
                Me.Format.wFormatTag = -2 Then
                If Me.Format.nChannels <= 2 Then
                    Return True
                End If
            End If
        End Function
        ''' <summary>
        ''' The negotiated format; VideoExtractAudio may lower its channel count before the run, and
        ''' BufferCB and WriteHeader read the result.
        ''' </summary>
        Public Format As DirectShowLib.WaveFormatEx
        ''' <summary>
        ''' Bytes per frame of a source with more than two channels, before Format was rescaled to
        ''' two; 0 otherwise.
        ''' </summary>
        Public SourceBlockAlign As Integer


#Region "IDisposable Support"
        ''' <summary>
        ''' Makes a second Dispose, as happens after a successful run, a no-op.
        ''' </summary>
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The file is closed only on an explicit Dispose, never from a finalizer.
            If Not Me.disposedValue Then
                If disposing Then
                    CloseFile()
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ''' <summary>
        ''' Both VideoExtractAudio paths call this; the flag stops the file from being patched
        ''' twice.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region


    End Class

#End Region

    ''' <summary>
    ''' Runs the whole job: checks paths, extracts frames unless audio-only, then audio, then writes
    ''' results into vtPars. Also called directly from frmVideoExtract_Shown.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim wRet As Integer

        ' The snapshots folder is checked even in audio-only mode, so it must exist before
        ' anything runs.
        If Not System.IO.Directory.Exists(txtSnapshotsFolder.Text) Then
            MsgBox("Snapshots folder doesn't exist", MsgBoxStyle.Critical)
            Exit Sub
        End If

        If Not System.IO.File.Exists(txtSourceVideo.Text) Then
            MsgBox("Source video doesn't exist", MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' The button and text boxes are locked because the extraction loops pump messages and
        ' would otherwise accept another click during a run.
        Button1.Enabled = False
        Dim wAllOK As Boolean = True

        SetTextBoxStatus(False)

        lblOk1.Visible = False
        lblOK2.Visible = False
        ProgressBarVideo.Value = 0
        ProgressBarAudio.Value = 0

        Dim AudioOK As Boolean
        ' Frames are extracted when there are no parameters or audio-only is off.
        If vtPars Is Nothing OrElse Not vtPars.ExtractOptions.ExtractAudioOnly Then
            ' The 1 passed here has no effect on the interval, which comes from
            ' VideoCallbackClass.FrameIntervalSecs.
            wRet = VideoExtractFrames(txtSourceVideo.Text, txtSnapshotsFolder.Text, 1)
            Dim SnapshotsOK As Boolean
            ' The non-zero HRESULT is rethrown only to get its message text from DsError.
            If wRet <> 0 Then
                Try
                    DsError.ThrowExceptionForHR(wRet)
                Catch ex As System.Exception
                    Dim UserResponse As MsgBoxResult
                    UserResponse = MsgBox("Error extracting video." & vbCrLf & _
                           ex.Message & vbCrLf & _
                           "Try to extract audio ?", MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation, "Error")

                    ' Answering No skips the audio step; Yes continues even though the frames
                    ' failed.
                    If UserResponse = MsgBoxResult.No Then
                        wAllOK = False
                    End If
                End Try

            Else
                lblOk1.Visible = True
                SnapshotsOK = True
            End If
        End If

        If wAllOK Then
            ' -1 means no usable length; 0 tells VideoExtractAudio to query the graph; a positive
            ' value is reused from the video pass.
            Dim wVideoDuration As Double = -1
            ' In audio-only mode the video pass never ran, so the duration must come from the
            ' audio graph.
            If Not vtPars Is Nothing AndAlso vtPars.ExtractOptions.ExtractAudioOnly Then
                wVideoDuration = 0
            ElseIf Not wVideoCallback Is Nothing Then
                If wVideoCallback.Duration > 0 Then
                    wVideoDuration = wVideoCallback.Duration
                End If
            End If

            ' Audio runs only with a known or queryable duration.
            If wVideoDuration > -1 Then
                wRet = VideoExtractAudio(txtSourceVideo.Text, txtAudioFile.Text, wVideoDuration)
                If wRet <> 0 Then
                    Try
                        DsError.ThrowExceptionForHR(wRet)
                    Catch ex As System.Exception
                        MsgBox("Error extracting Audio." & vbCrLf & ex.Message & vbCrLf, MsgBoxStyle.Exclamation, "Error")
                    End Try

                Else
                    lblOK2.Visible = True
                    AudioOK = True
                End If
            Else
                MsgBox("Error getting audio length", MsgBoxStyle.Critical, "Error")
            End If

        End If

        ' Results go back only when the form was started with parameters.
        If Not vtPars Is Nothing Then
            With vtPars.Result
                ' Only successful audio sets ExitCode to 0; a failure leaves its existing value.
                If AudioOK Then
                    .ExitCode = 0
                End If

                ' LastShot is the number of the last JPEG saved, -1 if none.
                If Not vtPars.ExtractOptions.ExtractAudioOnly AndAlso wVideoCallback IsNot Nothing Then
                    .TotalSnaps = wVideoCallback.LastShot
                End If
            End With
        End If

        Button1.Enabled = True

        SetTextBoxStatus(True)

    End Sub

    ''' <summary>
    ''' True re-enables the three path boxes, False locks them during a run.
    ''' </summary>
    Private Sub SetTextBoxStatus(ByVal NewStatus As Boolean)
        txtAudioFile.Enabled = NewStatus
        txtSnapshotsFolder.Enabled = NewStatus
        txtSourceVideo.Enabled = NewStatus
    End Sub
    Private Sub frmVideoExtract_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Invalidating Panel1 makes Panel1_Paint fetch the newest frame; the timer is on only during
    ''' extraction loops.
    ''' </summary>
    Private Sub tmrUpdatePreview_Tick(ByVal sender As System.Object, ByVal e As EventArgs) Handles tmrUpdatePreview.Tick

        If wVideoCallback Is Nothing Then
            Exit Sub
        End If

        ' Repaint is queued and happens at the next DoEvents in the running loop.
        Panel1.Invalidate()
    End Sub

    ''' <summary>
    ''' Draws the latest video frame scaled to fit Panel1 while keeping its aspect ratio, anchored
    ''' at the top left.
    ''' </summary>
    Private Sub Panel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint
        If wVideoCallback Is Nothing Then
            Exit Sub
        End If

        ' GetImage returns Nothing until the first frame has arrived.
        PreviewBitmap = wVideoCallback.GetImage()

        If Not PreviewBitmap Is Nothing Then

            Dim g As Graphics = Graphics.FromImage(PreviewBitmap)
            Dim wWidth As Integer = Panel1.Width
            ' Fits the width first; example: a 400-pixel-wide panel and a 640x480 frame give
            ' height 300.
            Dim wHeight As Integer = CInt(Panel1.Width / wVideoCallback.Width * wVideoCallback.Height)
            ' If the fitted height overflows, the frame is fitted to the panel height instead.
            If wHeight > Panel1.Height Then
                wHeight = Panel1.Height
                wWidth = CInt(Panel1.Height / wVideoCallback.Height * wVideoCallback.Width)
            End If

            Dim g2 As Graphics = e.Graphics
            g2.InterpolationMode = Drawing2D.InterpolationMode.High
            g2.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            g2.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' The target rectangle does the scaling; the source bitmap keeps its full frame size.
            g2.DrawImage(PreviewBitmap, New RectangleF(0, 0, wWidth, wHeight))
        End If
    End Sub

    ''' <summary>
    ''' Sets the shared snapshot interval for all video callbacks, then optionally runs and closes;
    ''' needs LoadParameters to have been called first.
    ''' </summary>
    Private Sub frmVideoExtract_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        If vtPars Is Nothing Then
            Exit Sub
        End If

        With vtPars.ExtractOptions
            ' Shared, so it applies to the next VideoCallbackClass created, without being passed
            ' through VideoExtractFrames.
            VideoCallbackClass.FrameIntervalSecs = .FrameIntervalSecs
            If .StartWhenLoaded Then
                ' Runs synchronously, so the form closes only after both extractions end.
                Button1_Click(Nothing, Nothing)
                If .CloseWhenFinished Then
                    Me.Close()
                End If
            End If
        End With

    End Sub

#Region "Video Callback"
    ''' <summary>
    ''' Receives RGB24 frames from the grabber: keeps a recent frame in Buffer for the preview and
    ''' saves one letterboxed JPEG per FrameIntervalSecs. Buffer, CurPos and the sizes are shared
    ''' with the UI thread under Lock.
    ''' </summary>
    Private Class VideoCallbackClass
        Implements DirectShowLib.ISampleGrabberCB

        ''' <summary>
        ''' Frame size from the negotiated format; Height is always positive, with row order held in
        ''' Flip.
        ''' </summary>
        Public Width, Height As Integer
        ''' <summary>
        ''' False means bottom-up rows, so each bitmap is flipped vertically before use.
        ''' </summary>
        Public Flip As Boolean = False
        ''' <summary>
        ''' Raw copy of a frame; its upper bound equals BufferLen, so upper bound divided by Height
        ''' gives the row stride.
        ''' </summary>
        Public Buffer(0) As Byte

        Public SavePath As String
        Public Duration As Double
        Public CurPos As Double
        ''' <summary>
        ''' Default of 2 seconds unless frmVideoExtract_Shown sets it from the options.
        ''' </summary>
        Public Shared FrameIntervalSecs As Double = 2
        ''' <summary>
        ''' Starts far negative so the first frame, shot 0, is always saved.
        ''' </summary>
        Private PrevShot As Double = -1000
        ''' <summary>
        ''' Far negative so the first frame is always copied for the preview.
        ''' </summary>
        Private PrevSampleTime As Double = -1000
        Public FilePrefix As String
        ''' <summary>
        ''' Snapshots are always this size, with the frame letterboxed inside on black.
        ''' </summary>
        Public OutputWidth As Integer = 120
        Public OutputHeight As Integer = 80

        ''' <summary>
        ''' Updated after each JPEG is saved; Button1_Click reports it as TotalSnaps.
        ''' </summary>
        Public LastShot As Integer = -1

        ''' <summary>
        ''' Guards Buffer between BufferCB on the streaming thread and GetImage on the UI thread.
        ''' </summary>
        Public Lock As New Object
        ''' <summary>
        ''' Set after the first frame, so GetImage returns Nothing before any data exists.
        ''' </summary>
        Private ValidData As Boolean

        ''' <summary>
        ''' Updates the preview copy at most every 0.25 seconds of stream time and saves a snapshot
        ''' for the first frame of each new interval. Returns 0.
        ''' </summary>
        Public Function BufferCB(ByVal SampleTime As Double, ByVal pBuffer As System.IntPtr, ByVal BufferLen As Integer) As Integer _
            Implements DirectShowLib.ISampleGrabberCB.BufferCB

            SyncLock Lock
                Dim wSave As Boolean = False
                ' Resizing to BufferLen keeps the stride computation of BufferLen \ Height exact;
                ' example: 320x240 RGB24 gives 230400 bytes and stride 960.
                If Buffer.GetUpperBound(0) <> BufferLen Then
                    ReDim Buffer(BufferLen)
                End If

                CurPos = SampleTime
                ' Limits preview copying to frames more than 0.25 seconds apart in stream time.
                If SampleTime - PrevSampleTime > 0.25 Then
                    Marshal.Copy(pBuffer, Buffer, 0, BufferLen)
                    PrevSampleTime = SampleTime
                    wSave = True
                End If


                'save?
                If SavePath <> "" Then
                    ' Interval index of this frame; example: at 2-second intervals, time 5.3 gives
                    ' shot 2.
                    Dim wShot As Double = Int(SampleTime / FrameIntervalSecs)

                    ' Only the first frame seen in each interval is saved; later frames in the
                    ' same interval are skipped.
                    If wShot > PrevShot Then
                        PrevShot = wShot
                        If Not wSave Then
                            Marshal.Copy(pBuffer, Buffer, 0, BufferLen)
                        End If
                        ' Pinned so the bitmap can be built from the array's address without it
                        ' being moved.
                        Dim hnd As GCHandle = GCHandle.Alloc(Buffer, GCHandleType.Pinned)
                        ' The stride is BufferLen \ Height, derived from the array's upper bound.
                        Dim Snap As Bitmap = Util.BitmapFromRGB24(Width, Height, Buffer.GetUpperBound(0) \ Height, hnd.AddrOfPinnedObject)
                        ' Bottom-up rows are flipped so the image is upright.
                        If Flip = False Then
                            Snap.RotateFlip(RotateFlipType.RotateNoneFlipY)
                        End If

                        ' Unpinned after Snap is built, before SaveSnap uses it.
                        hnd.Free()

                        If OutputWidth <> 0 AndAlso OutputHeight = 0 Then
                            'don't change size

                        End If
                        ' The shot index becomes the file number, so file numbers follow stream
                        ' time rather than a running count.
                        SaveSnap(Snap, CInt(wShot))

                    End If

                End If

                ValidData = True

            End SyncLock

            Return 0
        End Function

        ''' <summary>
        ''' Scales bmp to fit OutputWidth by OutputHeight, centres it on black, and saves it as
        ''' prefix + number + .jpg in SavePath.
        ''' </summary>
        Private Sub SaveSnap(ByVal bmp As Bitmap, ByVal Number As Integer)
            Dim wWidth As Integer = OutputWidth
            ' Fit to width first; example: 640x480 into 120x80 gives height 90, which is too tall.
            Dim wHeight As Integer = CInt(OutputWidth / Width * Height)
            ' Then fit to height: 80 high and 80 / 480 * 640, about 107, wide.
            If wHeight > OutputHeight Then
                wHeight = OutputHeight
                wWidth = CInt(OutputHeight / Height * Width)
            End If

            ' Centring offsets; example: (120 - 106.67) / 2 = 6.67 rounds to 7 and top is 0.
            Dim wLeft As Integer = CInt(OutputWidth / 2 - wWidth / 2)
            Dim wTop As Integer = CInt(OutputHeight / 2 - wHeight / 2)
            ' A new canvas each time at the fixed output size.
            Dim wNew As New Bitmap(OutputWidth, OutputHeight)

            Dim g As Graphics = Graphics.FromImage(wNew)
            With g
                .FillRectangle(Brushes.Black, 0, 0, OutputWidth, OutputHeight)

                .InterpolationMode = Drawing2D.InterpolationMode.High
                .CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                .SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                .DrawImage(bmp, New RectangleF(wLeft, wTop, wWidth, wHeight))
            End With

            ' Saving overwrites any file of the same name in SavePath.
            wNew.Save(SavePath & System.IO.Path.DirectorySeparatorChar & FilePrefix & Number & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
            ' Set only after the save returned, so a failed save leaves the previous number.
            Me.LastShot = Number

        End Sub

        ''' <summary>
        ''' Not used because the grabber runs in BufferCB mode.
        ''' </summary>
        Public Function SampleCB(ByVal SampleTime As Double, ByVal pSample As DirectShowLib.IMediaSample) As Integer _
            Implements DirectShowLib.ISampleGrabberCB.SampleCB

            Return 0
        End Function

        ''' <summary>
        ''' Builds a new bitmap from the latest preview copy under Lock, so it can't read Buffer
        ''' while BufferCB resizes or fills it.
        ''' </summary>
        Public Function GetImage() As Bitmap

            SyncLock Lock
                ' Before the first sample there is nothing to show and Nothing is returned.
                If ValidData Then
                    ' The array is pinned only while the bitmap is created and flipped, then freed
                    ' before returning.
                    Dim hnd As GCHandle = GCHandle.Alloc(Buffer, GCHandleType.Pinned)
                    Dim Image As Bitmap = Util.BitmapFromRGB24(Width, Height, Buffer.GetUpperBound(0) \ Height, hnd.AddrOfPinnedObject)
                    If Flip = False Then
                        Image.RotateFlip(RotateFlipType.RotateNoneFlipY)
                    End If

                    hnd.Free()
                    Return Image
                End If
            End SyncLock

            Return Nothing

        End Function
    End Class
#End Region

End Class
