' Stand-in for the DirectShow filter graph manager and the filters that VideoTools and Main build
' graphs from: the file source (MediaFile.vb), the sample grabber, the null renderer and the WM ASF writer.
' Run starts a streaming thread that reads the connected streams of each source in time order and hands
' each sample to the sample grabbers on its path (BufferCB), then queues EC_COMPLETE. Without a reference
' clock (SetSyncSource(Nothing)) samples go as fast as they are read, otherwise at their media time.
' No picture or sound is shown or played: a rendered graph only keeps the time.
Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices

Namespace DirectShowLib

#Region "Pins and enumerators"
    ''' <summary>
    ''' A pin. An output pin offers Types; a connection stores the agreed type on both ends.
    ''' </summary>
    Friend Class StubPin
        Implements IPin

        Public Name As String
        Public Direction As PinDirection
        Public Owner As IBaseFilter
        Public Types As New List(Of PinType)
        Public ConnectedPin As StubPin
        Public Connection As PinType

        Public Sub New(ByVal Owner As IBaseFilter, ByVal Name As String, ByVal Direction As PinDirection)
            Me.Owner = Owner
            Me.Name = Name
            Me.Direction = Direction
        End Sub

        ''' <summary>
        ''' The types this output pin can offer now: a grabber passes on the type of its input.
        ''' </summary>
        Public Function Offered() As List(Of PinType)
            Dim sg As SampleGrabber = TryCast(Owner, SampleGrabber)
            If sg IsNot Nothing Then
                Dim l As New List(Of PinType)
                If sg.InputPin.Connection IsNot Nothing Then l.Add(sg.InputPin.Connection)
                Return l
            End If
            Return Types
        End Function

        ''' <summary>
        ''' Whether this input pin takes the type: a grabber takes only the type set by SetMediaType.
        ''' </summary>
        Public Function Accepts(ByVal t As PinType) As Boolean
            Dim sg As SampleGrabber = TryCast(Owner, SampleGrabber)
            If sg Is Nothing Then Return True
            If sg.WantedMajor <> Guid.Empty AndAlso sg.WantedMajor <> t.Major Then Return False
            If sg.WantedSub <> Guid.Empty AndAlso sg.WantedSub <> t.Sub Then Return False
            Return True
        End Function

        Public Function Connect(ByVal pReceivePin As IPin, ByVal pmt As AMMediaType) As Integer Implements IPin.Connect
            Dim dest As StubPin = TryCast(pReceivePin, StubPin)
            If dest Is Nothing OrElse Direction <> PinDirection.Output OrElse dest.Direction <> PinDirection.Input Then Return ErrorCodes.E_INVALIDARG
            If ConnectedPin IsNot Nothing OrElse dest.ConnectedPin IsNot Nothing Then Return ErrorCodes.VFW_E_ALREADY_CONNECTED
            For Each t As PinType In Offered()
                ' Only the major type of pmt is compared, not its subtype or format. DirectShow
                ' matches every field that a partial media type fills in.
                If (pmt Is Nothing OrElse pmt.majorType = Guid.Empty OrElse pmt.majorType = t.Major) AndAlso dest.Accepts(t) Then
                    ConnectedPin = dest
                    dest.ConnectedPin = Me
                    Connection = t
                    dest.Connection = t
                    Return ErrorCodes.S_OK
                End If
            Next
            Return ErrorCodes.VFW_E_CANNOT_CONNECT
        End Function

        Public Function Disconnect() As Integer Implements IPin.Disconnect
            If ConnectedPin Is Nothing Then Return ErrorCodes.S_FALSE
            ' The peer's side is cleared as well. In DirectShow, IPin.Disconnect frees only the
            ' pin it is called on, and the other end must be disconnected by its own call.
            If ConnectedPin.ConnectedPin Is Me Then
                ConnectedPin.ConnectedPin = Nothing
                ConnectedPin.Connection = Nothing
            End If
            ConnectedPin = Nothing
            Connection = Nothing
            Return ErrorCodes.S_OK
        End Function

        Public Function ConnectedTo(ByRef ppPin As IPin) As Integer Implements IPin.ConnectedTo
            ppPin = ConnectedPin
            If ConnectedPin Is Nothing Then Return ErrorCodes.VFW_E_NOT_CONNECTED
            Return ErrorCodes.S_OK
        End Function

        Public Function ConnectionMediaType(ByVal pmt As AMMediaType) As Integer Implements IPin.ConnectionMediaType
            If Connection Is Nothing Then Return ErrorCodes.VFW_E_NOT_CONNECTED
            Connection.Fill(pmt)
            Return ErrorCodes.S_OK
        End Function

        Public Function QueryPinInfo(ByRef pInfo As PinInfo) As Integer Implements IPin.QueryPinInfo
            pInfo.filter = Owner
            pInfo.dir = Direction
            pInfo.name = Name
            Return ErrorCodes.S_OK
        End Function

        Public Function EnumMediaTypes(ByRef ppEnum As IEnumMediaTypes) As Integer Implements IPin.EnumMediaTypes
            If Direction = PinDirection.Output Then
                ppEnum = New ListEnum(Offered())
            Else
                ppEnum = New ListEnum(New List(Of PinType))
            End If
            Return ErrorCodes.S_OK
        End Function
    End Class

    ''' <summary>
    ''' A media type held in managed form; Fill copies it into an AMMediaType with a new format block.
    ''' </summary>
    Friend Class PinType
        Public Major As Guid
        Public [Sub] As Guid
        Public FormatType As Guid
        Public Format As Object

        Public Sub New(ByVal Major As Guid, ByVal [Sub] As Guid, ByVal FormatType As Guid, ByVal Format As Object)
            Me.Major = Major
            Me.Sub = [Sub]
            Me.FormatType = FormatType
            Me.Format = Format
        End Sub

        Public Sub Fill(ByVal mt As AMMediaType)
            mt.majorType = Major
            mt.subType = [Sub]
            mt.formatType = FormatType
            mt.formatSize = Marshal.SizeOf(Format)
            mt.formatPtr = Marshal.AllocCoTaskMem(mt.formatSize)
            Marshal.StructureToPtr(Format, mt.formatPtr, False)
        End Sub
    End Class

    ''' <summary>
    ''' One enumerator for pins, media types and filters: Next gives one item and 0, then 1 (S_FALSE).
    ''' </summary>
    Friend Class ListEnum
        Implements IEnumPins, IEnumMediaTypes, IEnumFilters

        Private Items As IList
        Private Index As Integer

        Public Sub New(ByVal Items As IList)
            Me.Items = Items
        End Sub

        ''' <summary>
        ''' Next ignores the requested count and pcFetched and puts at most one item in element 0. A
        ''' DirectShow enumerator fills up to the requested count and writes the number fetched.
        ''' </summary>
        Private Function NextItem(ByVal Target As Array) As Integer
            If Index >= Items.Count Then Return ErrorCodes.S_FALSE
            Dim item As Object = Items(Index)
            Index += 1
            If TypeOf item Is PinType Then
                Dim mt As New AMMediaType
                DirectCast(item, PinType).Fill(mt)
                item = mt
            End If
            Target.SetValue(item, 0)
            Return ErrorCodes.S_OK
        End Function

        Public Function NextPin(ByVal cPins As Integer, ByVal ppPins As IPin(), ByVal pcFetched As IntPtr) As Integer Implements IEnumPins.Next
            Return NextItem(ppPins)
        End Function

        Public Function NextType(ByVal cMediaTypes As Integer, ByVal ppMediaTypes As AMMediaType(), ByVal pcFetched As IntPtr) As Integer Implements IEnumMediaTypes.Next
            Return NextItem(ppMediaTypes)
        End Function

        Public Function NextFilter(ByVal cFilters As Integer, ByVal ppFilter As IBaseFilter(), ByVal pcFetched As IntPtr) As Integer Implements IEnumFilters.Next
            Return NextItem(ppFilter)
        End Function
    End Class
#End Region

#Region "Filters"
    ''' <summary>
    ''' The file source: an output pin "Video" (RGB24, VideoInfo) and/or "Audio" (PCM, WaveEx).
    ''' </summary>
    Friend Class SourceFilter
        Implements IBaseFilter

        Public Media As New MediaFile
        Public Pins As New List(Of StubPin)
        Public FilterName As String
        Public VideoPin As StubPin
        Public AudioPin As StubPin

        Public Function Open(ByVal wFile As String) As Integer
            Dim hr As Integer = Media.Open(wFile)
            If hr <> 0 Then Return hr
            ' These pins give decoded RGB24 video and PCM sound straight from the file source. In
            ' a DirectShow graph such types usually come only from splitter and decoder filters
            ' downstream of the source.
            If Media.HasVideo Then
                VideoPin = New StubPin(Me, "Video", PinDirection.Output)
                VideoPin.Types.Add(New PinType(MediaType.Video, MediaSubType.RGB24, FormatType.VideoInfo, Media.CreateVideoFormat()))
                Pins.Add(VideoPin)
            End If
            If Media.HasAudio Then
                AudioPin = New StubPin(Me, "Audio", PinDirection.Output)
                AudioPin.Types.Add(New PinType(MediaType.Audio, MediaSubType.PCM, FormatType.WaveEx, Media.AudioFormat))
                Pins.Add(AudioPin)
            End If
            Return 0
        End Function

        Public Function EnumPins(ByRef ppEnum As IEnumPins) As Integer Implements IBaseFilter.EnumPins
            ppEnum = New ListEnum(Pins)
            Return ErrorCodes.S_OK
        End Function

        Public Function QueryFilterInfo(ByRef pInfo As FilterInfo) As Integer Implements IBaseFilter.QueryFilterInfo
            pInfo.achName = FilterName
            Return ErrorCodes.S_OK
        End Function
    End Class

    ''' <summary>
    ''' The sample grabber: pins "Input" and "Output". Its input takes only the type given to
    ''' SetMediaType; each sample that passes goes to the callback (1 = BufferCB, 0 = SampleCB).
    ''' </summary>
    Public Class SampleGrabber
        Implements IBaseFilter, ISampleGrabber

        Friend InputPin As StubPin
        Friend OutputPin As StubPin
        Friend WantedMajor As Guid
        Friend WantedSub As Guid
        Friend Callback As ISampleGrabberCB
        Friend CallbackMethod As Integer
        Friend OneShot As Boolean
        Friend FilterName As String

        Private Class Sample
            Implements IMediaSample
        End Class

        Public Sub New()
            InputPin = New StubPin(Me, "Input", PinDirection.Input)
            OutputPin = New StubPin(Me, "Output", PinDirection.Output)
        End Sub

        Friend Sub Deliver(ByVal SampleTime As Double, ByVal Data As Byte())
            If Callback Is Nothing Then Exit Sub
            If CallbackMethod = 1 Then
                Dim h As GCHandle = GCHandle.Alloc(Data, GCHandleType.Pinned)
                Try
                    Callback.BufferCB(SampleTime, h.AddrOfPinnedObject, Data.Length)
                Finally
                    h.Free()
                End Try
            Else
                ' Method 0 hands over a sample object with no data, times or length. The
                ' IMediaSample of DirectShow exposes the sample's buffer.
                Callback.SampleCB(SampleTime, New Sample)
            End If
        End Sub

        Public Function EnumPins(ByRef ppEnum As IEnumPins) As Integer Implements IBaseFilter.EnumPins
            ppEnum = New ListEnum(New StubPin() {InputPin, OutputPin})
            Return ErrorCodes.S_OK
        End Function

        Public Function QueryFilterInfo(ByRef pInfo As FilterInfo) As Integer Implements IBaseFilter.QueryFilterInfo
            pInfo.achName = FilterName
            Return ErrorCodes.S_OK
        End Function

        Public Function SetOneShot(ByVal OneShot As Boolean) As Integer Implements ISampleGrabber.SetOneShot
            Me.OneShot = OneShot
            Return ErrorCodes.S_OK
        End Function

        ''' <summary>
        ''' Only the major type and subtype are kept, so the format type of pmt never limits a
        ''' connection. The real grabber also checks a format type when one is set.
        ''' </summary>
        Public Function SetMediaType(ByVal pmt As AMMediaType) As Integer Implements ISampleGrabber.SetMediaType
            WantedMajor = pmt.majorType
            WantedSub = pmt.subType
            Return ErrorCodes.S_OK
        End Function

        Public Function GetConnectedMediaType(ByVal pmt As AMMediaType) As Integer Implements ISampleGrabber.GetConnectedMediaType
            Return InputPin.ConnectionMediaType(pmt)
        End Function

        ''' <summary>
        ''' The argument is ignored and no sample is kept. The real grabber copies each sample into
        ''' an internal buffer when buffering is on.
        ''' </summary>
        Public Function SetBufferSamples(ByVal BufferThem As Boolean) As Integer Implements ISampleGrabber.SetBufferSamples
            Return ErrorCodes.S_OK
        End Function

        Public Function SetCallback(ByVal pCallback As ISampleGrabberCB, ByVal WhichMethodToCallback As Integer) As Integer Implements ISampleGrabber.SetCallback
            Callback = pCallback
            CallbackMethod = WhichMethodToCallback
            Return ErrorCodes.S_OK
        End Function
    End Class

    ''' <summary>
    ''' A renderer that drops what it receives: one input pin, "In" for the null renderer, another
    ''' name for the renderers that RenderFile adds.
    ''' </summary>
    Public Class NullRenderer
        Implements IBaseFilter

        Friend InputPin As StubPin
        Friend FilterName As String

        Public Sub New()
            Me.New("In")
        End Sub

        Friend Sub New(ByVal PinName As String)
            InputPin = New StubPin(Me, PinName, PinDirection.Input)
        End Sub

        Public Function EnumPins(ByRef ppEnum As IEnumPins) As Integer Implements IBaseFilter.EnumPins
            ppEnum = New ListEnum(New StubPin() {InputPin})
            Return ErrorCodes.S_OK
        End Function

        Public Function QueryFilterInfo(ByRef pInfo As FilterInfo) As Integer Implements IBaseFilter.QueryFilterInfo
            pInfo.achName = FilterName
            Return ErrorCodes.S_OK
        End Function
    End Class

    ''' <summary>
    ''' The WM ASF writer filter. Encoding goes through WindowsMediaLib's writer instead, so this filter
    ''' has no pins.
    ''' </summary>
    Public Class WMAsfWriter
        Implements IBaseFilter

        Public Function EnumPins(ByRef ppEnum As IEnumPins) As Integer Implements IBaseFilter.EnumPins
            ppEnum = New ListEnum(New List(Of StubPin))
            Return ErrorCodes.S_OK
        End Function

        Public Function QueryFilterInfo(ByRef pInfo As FilterInfo) As Integer Implements IBaseFilter.QueryFilterInfo
            pInfo.achName = "WM ASF Writer"
            Return ErrorCodes.S_OK
        End Function
    End Class
#End Region

#Region "Filter graph"
    Public Class FilterGraph
        Implements IFilterGraph2, IMediaFilter, IMediaControl, IMediaEvent, IMediaSeeking, IVideoWindow

        Private Filters As New List(Of IBaseFilter)
        Private Names As New List(Of String)
        Private Events As New Queue(Of EventCode)
        Private UseClock As Boolean = True
        Private State As FilterState = FilterState.Stopped
        Private Streamer As Thread
        Private StopRequested As Boolean
        ''' <summary>
        ''' Start position for the next Run and position of the last sample, in 100 ns units.
        ''' </summary>
        Private StartPosition As Long
        Private CurrentPosition As Long
        Private WindowWidth As Integer = -1
        Private WindowHeight As Integer = -1
        Private Lock As New Object

#Region "IGraphBuilder"
        Public Function AddFilter(ByVal pFilter As IBaseFilter, ByVal pName As String) As Integer Implements IGraphBuilder.AddFilter
            If pFilter Is Nothing Then Return ErrorCodes.E_INVALIDARG
            ' Duplicate names are stored as given, and FindFilterByName returns the first match.
            ' DirectShow makes such a name unique and returns VFW_S_DUPLICATE_NAME.
            Filters.Add(pFilter)
            Names.Add(pName)
            If TypeOf pFilter Is SampleGrabber Then DirectCast(pFilter, SampleGrabber).FilterName = pName
            If TypeOf pFilter Is NullRenderer Then DirectCast(pFilter, NullRenderer).FilterName = pName
            If TypeOf pFilter Is SourceFilter Then DirectCast(pFilter, SourceFilter).FilterName = pName
            Return ErrorCodes.S_OK
        End Function

        Public Function RemoveFilter(ByVal pFilter As IBaseFilter) As Integer Implements IGraphBuilder.RemoveFilter
            Dim i As Integer = Filters.IndexOf(pFilter)
            If i < 0 Then Return ErrorCodes.VFW_E_NOT_FOUND
            Dim pEnum As IEnumPins = Nothing
            Dim pins(0) As IPin
            pFilter.EnumPins(pEnum)
            While pEnum.Next(1, pins, IntPtr.Zero) = 0
                Dim p As StubPin = DirectCast(pins(0), StubPin)
                If p.ConnectedPin IsNot Nothing Then p.ConnectedPin.Disconnect()
                p.Disconnect()
            End While
            Filters.RemoveAt(i)
            Names.RemoveAt(i)
            Return ErrorCodes.S_OK
        End Function

        Public Function EnumFilters(ByRef ppEnum As IEnumFilters) As Integer Implements IGraphBuilder.EnumFilters
            ppEnum = New ListEnum(New List(Of IBaseFilter)(Filters))
            Return ErrorCodes.S_OK
        End Function

        Public Function FindFilterByName(ByVal pName As String, ByRef ppFilter As IBaseFilter) As Integer Implements IGraphBuilder.FindFilterByName
            Dim i As Integer = Names.IndexOf(pName)
            If i < 0 Then
                ppFilter = Nothing
                Return ErrorCodes.VFW_E_NOT_FOUND
            End If
            ppFilter = Filters(i)
            Return ErrorCodes.S_OK
        End Function

        Public Function Connect(ByVal ppinOut As IPin, ByVal ppinIn As IPin) As Integer Implements IGraphBuilder.Connect
            If ppinOut Is Nothing OrElse ppinIn Is Nothing Then Return ErrorCodes.E_INVALIDARG
            ' Only a direct connection is tried. DirectShow's graph manager also inserts
            ' intermediate filters such as decoders when the pins cannot connect directly.
            Return ppinOut.Connect(ppinIn, Nothing)
        End Function

        ''' <summary>
        ''' Adds the source and connects its video to a "Video Renderer" and its sound to a
        ''' "Default DirectSound Device".
        ''' </summary>
        Public Function RenderFile(ByVal lpcwstrFile As String, ByVal lpcwstrPlayList As String) As Integer Implements IGraphBuilder.RenderFile
            Dim src As IBaseFilter = Nothing
            Dim hr As Integer = AddSourceFilter(lpcwstrFile, lpcwstrFile, src)
            If hr <> 0 Then Return hr
            Dim source As SourceFilter = DirectCast(src, SourceFilter)
            ' Both renderers are null renderers under the names DirectShow would give, so nothing
            ' is drawn or played. S_OK comes back whatever the Connect calls return, while
            ' DirectShow's RenderFile reports a failed or partial render.
            If source.VideoPin IsNot Nothing Then
                Dim r As New NullRenderer("Input")
                AddFilter(r, "Video Renderer")
                Connect(source.VideoPin, r.InputPin)
            End If
            If source.AudioPin IsNot Nothing Then
                Dim r As New NullRenderer("Audio Input pin (rendered)")
                AddFilter(r, "Default DirectSound Device")
                Connect(source.AudioPin, r.InputPin)
            End If
            Return ErrorCodes.S_OK
        End Function

        Public Function AddSourceFilter(ByVal lpcwstrFileName As String, ByVal lpcwstrFilterName As String, ByRef ppFilter As IBaseFilter) As Integer Implements IGraphBuilder.AddSourceFilter
            Dim source As New SourceFilter
            Dim hr As Integer = source.Open(lpcwstrFileName)
            If hr <> 0 Then
                ppFilter = Nothing
                Return hr
            End If
            AddFilter(source, lpcwstrFilterName)
            ppFilter = source
            Return ErrorCodes.S_OK
        End Function
#End Region

#Region "IMediaFilter, IMediaControl"
        Public Function SetSyncSource(ByVal pClock As IReferenceClock) As Integer Implements IMediaFilter.SetSyncSource
            ' A given clock is never read: StreamThread times samples by the system time from
            ' DateTime.UtcNow. DirectShow times them by the clock that was set.
            UseClock = pClock IsNot Nothing
            Return ErrorCodes.S_OK
        End Function

        Public Function Run() As Integer Implements IMediaControl.Run
            SyncLock Lock
                If State = FilterState.Running Then Return ErrorCodes.S_OK
                Dim wasStopped As Boolean = (Streamer Is Nothing)
                State = FilterState.Running
                If wasStopped Then
                    StopRequested = False
                    Streamer = New Thread(AddressOf StreamThread)
                    Streamer.IsBackground = True
                    Streamer.Start()
                End If
            End SyncLock
            Return ErrorCodes.S_OK
        End Function

        Public Function Pause() As Integer Implements IMediaControl.Pause
            SyncLock Lock
                ' From Stopped no streaming thread is started, so nothing reaches the grabbers
                ' until Run. Pausing a DirectShow graph cues it and lets the first samples flow.
                State = FilterState.Paused
            End SyncLock
            Return ErrorCodes.S_OK
        End Function

        ''' <summary>
        ''' Ends the streaming thread. A callback that never returns is left behind on its
        ''' background thread.
        ''' </summary>
        Public Function [Stop]() As Integer Implements IMediaControl.Stop
            Dim t As Thread
            SyncLock Lock
                StopRequested = True
                State = FilterState.Stopped
                t = Streamer
                Streamer = Nothing
            End SyncLock
            If t IsNot Nothing AndAlso t IsNot Thread.CurrentThread Then t.Join(2000)
            Return ErrorCodes.S_OK
        End Function

        Public Function GetState(ByVal msTimeout As Integer, ByRef pfs As FilterState) As Integer Implements IMediaControl.GetState
            ' msTimeout is ignored and S_OK comes back at once. DirectShow can return
            ' VFW_S_STATE_INTERMEDIATE while a state change is still under way.
            pfs = State
            Return ErrorCodes.S_OK
        End Function
#End Region

#Region "Streaming"
        Private Class StreamPath
            Public Source As SourceFilter
            Public Chunks As List(Of MediaFile.Chunk)
            Public Grabbers As New List(Of SampleGrabber)
            Public Index As Integer
            Public Video As Boolean
            Public BytesBefore As Long
            Public Reader As FileStream

            ''' <summary>
            ''' Media time of the next sample in 100 ns units.
            ''' </summary>
            Public Function NextTime() As Long
                If Video Then Return Index * Source.Media.AvgTimePerFrame
                Return CLng(BytesBefore * 10000000.0 / Source.Media.AudioFormat.nAvgBytesPerSec)
            End Function
        End Class

        ''' <summary>
        ''' Follows each connected source pin downstream and notes the grabbers on its way.
        ''' </summary>
        Private Function BuildPaths() As List(Of StreamPath)
            Dim paths As New List(Of StreamPath)
            For Each f As IBaseFilter In Filters
                Dim source As SourceFilter = TryCast(f, SourceFilter)
                If source Is Nothing Then Continue For
                For Each p As StubPin In source.Pins
                    If p.ConnectedPin Is Nothing Then Continue For
                    Dim sp As New StreamPath
                    sp.Source = source
                    sp.Video = (p Is source.VideoPin)
                    sp.Chunks = If(sp.Video, source.Media.VideoChunks, source.Media.AudioChunks)
                    Dim cur As StubPin = p.ConnectedPin
                    While cur IsNot Nothing
                        Dim sg As SampleGrabber = TryCast(cur.Owner, SampleGrabber)
                        If sg Is Nothing Then Exit While
                        sp.Grabbers.Add(sg)
                        cur = sg.OutputPin.ConnectedPin
                    End While
                    ' Samples before the start position are skipped.
                    While sp.Index < sp.Chunks.Count AndAlso sp.NextTime() < StartPosition AndAlso Not source.Media.Still
                        sp.BytesBefore += sp.Chunks(sp.Index).Size
                        sp.Index += 1
                    End While
                    If Not source.Media.Still Then sp.Reader = New FileStream(source.Media.FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    paths.Add(sp)
                Next
            Next
            Return paths
        End Function

        Private Sub StreamThread()
            Dim paths As List(Of StreamPath) = BuildPaths()
            Dim clockStart As Long = DateTime.UtcNow.Ticks
            Dim clockBase As Long = StartPosition
            Try
                Do
                    ' The stream whose next sample comes first goes next.
                    Dim sp As StreamPath = Nothing
                    For Each p As StreamPath In paths
                        If p.Index < p.Chunks.Count AndAlso (sp Is Nothing OrElse p.NextTime() < sp.NextTime()) Then sp = p
                    Next
                    If sp Is Nothing Then Exit Do
                    Dim sampleTime As Long = sp.NextTime()

                    ' Paused keeps the position; with a clock, the sample waits for its time.
                    Do
                        If StopRequested Then Exit Sub
                        If State = FilterState.Paused Then
                            clockStart = DateTime.UtcNow.Ticks
                            clockBase = CurrentPosition
                        ElseIf Not UseClock OrElse clockBase + (DateTime.UtcNow.Ticks - clockStart) >= sampleTime Then
                            Exit Do
                        End If
                        Thread.Sleep(1)
                    Loop

                    Dim c As MediaFile.Chunk = sp.Chunks(sp.Index)
                    Dim data As Byte() = sp.Source.Media.ReadChunk(sp.Reader, c)
                    sp.Index += 1
                    sp.BytesBefore += c.Size
                    CurrentPosition = sampleTime
                    For Each sg As SampleGrabber In sp.Grabbers
                        sg.Deliver(sampleTime / 10000000.0, data)
                        ' A one-shot grabber ends its stream after the first sample.
                        If sg.OneShot Then sp.Index = sp.Chunks.Count
                    Next
                Loop
                If UseClock Then
                    ' A rendered graph plays to the end of its duration.
                    Dim d As Long = GetDurationValue()
                    While Not StopRequested AndAlso clockBase + (DateTime.UtcNow.Ticks - clockStart) < d
                        If State = FilterState.Paused Then
                            clockStart = DateTime.UtcNow.Ticks
                            clockBase = CurrentPosition
                        Else
                            CurrentPosition = clockBase + (DateTime.UtcNow.Ticks - clockStart)
                        End If
                        Thread.Sleep(10)
                    End While
                    If StopRequested Then Exit Sub
                    CurrentPosition = d
                End If
                SyncLock Events
                    Events.Enqueue(EventCode.Complete)
                End SyncLock
            Finally
                For Each p As StreamPath In paths
                    If p.Reader IsNot Nothing Then p.Reader.Close()
                Next
            End Try
        End Sub
#End Region

#Region "IMediaEvent"
        ''' <summary>
        ''' Returns 0 with the next event, or E_ABORT when none came within msTimeout (-1 waits).
        ''' </summary>
        Public Function GetEvent(ByRef lEventCode As EventCode, ByRef lParam1 As IntPtr, ByRef lParam2 As IntPtr, ByVal msTimeout As Integer) As Integer Implements IMediaEvent.GetEvent
            Dim waitUntil As Long = CLng(Environment.TickCount) + msTimeout
            Do
                SyncLock Events
                    If Events.Count > 0 Then
                        lEventCode = Events.Dequeue()
                        lParam1 = IntPtr.Zero
                        lParam2 = IntPtr.Zero
                        Return ErrorCodes.S_OK
                    End If
                End SyncLock
                If msTimeout >= 0 AndAlso Environment.TickCount >= waitUntil Then Return ErrorCodes.E_ABORT
                Thread.Sleep(1)
            Loop
        End Function

        Public Function FreeEventParams(ByVal lEvCode As EventCode, ByVal lParam1 As IntPtr, ByVal lParam2 As IntPtr) As Integer Implements IMediaEvent.FreeEventParams
            Return ErrorCodes.S_OK
        End Function
#End Region

#Region "IMediaSeeking"
        Public Function GetCapabilities(ByRef pCapabilities As AMSeekingSeekingCapabilities) As Integer Implements IMediaSeeking.GetCapabilities
            pCapabilities = AMSeekingSeekingCapabilities.CanSeekAbsolute Or AMSeekingSeekingCapabilities.CanGetDuration
            Return ErrorCodes.S_OK
        End Function

        Private Function GetDurationValue() As Long
            Dim d As Long = 0
            For Each f As IBaseFilter In Filters
                If TypeOf f Is SourceFilter Then d = Math.Max(d, DirectCast(f, SourceFilter).Media.Duration)
            Next
            Return d
        End Function

        Public Function GetDuration(ByRef pDuration As Long) As Integer Implements IMediaSeeking.GetDuration
            pDuration = GetDurationValue()
            Return ErrorCodes.S_OK
        End Function

        Public Function GetCurrentPosition(ByRef pCurrent As Long) As Integer Implements IMediaSeeking.GetCurrentPosition
            pCurrent = CurrentPosition
            Return ErrorCodes.S_OK
        End Function

        ''' <summary>
        ''' Sets the start position; a running or paused graph restarts from there.
        ''' </summary>
        Public Function SetPositions(ByVal pCurrent As DsLong, ByVal dwCurrentFlags As AMSeekingSeekingFlags, ByVal pStop As DsLong, ByVal dwStopFlags As AMSeekingSeekingFlags) As Integer Implements IMediaSeeking.SetPositions
            ' Relative and incremental positioning, pStop and dwStopFlags are ignored, and S_OK is
            ' still returned. DirectShow applies them.
            If (dwCurrentFlags And AMSeekingSeekingFlags.AbsolutePositioning) = 0 OrElse pCurrent Is Nothing Then Return ErrorCodes.S_OK
            Dim wasState As FilterState = State
            If Streamer IsNot Nothing Then [Stop]()
            StartPosition = Math.Max(0, pCurrent.ToInt64)
            CurrentPosition = StartPosition
            If wasState <> FilterState.Stopped Then
                Run()
                If wasState = FilterState.Paused Then Pause()
            End If
            Return ErrorCodes.S_OK
        End Function
#End Region

#Region "IVideoWindow"
        ''' <summary>
        ''' There is no screen output: the window keeps its size, which starts as the video's.
        ''' </summary>
        Private Function VideoSize(ByVal GetWidth As Boolean) As Integer
            For Each f As IBaseFilter In Filters
                Dim source As SourceFilter = TryCast(f, SourceFilter)
                If source IsNot Nothing AndAlso source.Media.HasVideo Then
                    Return If(GetWidth, source.Media.Width, source.Media.Height)
                End If
            Next
            Return 0
        End Function

        Public Function put_Caption(ByVal caption As String) As Integer Implements IVideoWindow.put_Caption
            Return ErrorCodes.S_OK
        End Function

        Public Function put_WindowStyle(ByVal windowStyle As WindowStyle) As Integer Implements IVideoWindow.put_WindowStyle
            Return ErrorCodes.S_OK
        End Function

        ''' <summary>
        ''' The left edge is dropped, and so is the top in put_Top. DirectShow's video window moves
        ''' to them.
        ''' </summary>
        Public Function put_Left(ByVal left As Integer) As Integer Implements IVideoWindow.put_Left
            Return ErrorCodes.S_OK
        End Function

        Public Function put_Width(ByVal width As Integer) As Integer Implements IVideoWindow.put_Width
            WindowWidth = width
            Return ErrorCodes.S_OK
        End Function

        Public Function get_Width(ByRef pWidth As Integer) As Integer Implements IVideoWindow.get_Width
            pWidth = If(WindowWidth >= 0, WindowWidth, VideoSize(True))
            Return ErrorCodes.S_OK
        End Function

        Public Function put_Top(ByVal top As Integer) As Integer Implements IVideoWindow.put_Top
            Return ErrorCodes.S_OK
        End Function

        Public Function put_Height(ByVal height As Integer) As Integer Implements IVideoWindow.put_Height
            WindowHeight = height
            Return ErrorCodes.S_OK
        End Function

        Public Function get_Height(ByRef pHeight As Integer) As Integer Implements IVideoWindow.get_Height
            pHeight = If(WindowHeight >= 0, WindowHeight, VideoSize(False))
            Return ErrorCodes.S_OK
        End Function

        Public Function put_Owner(ByVal owner As IntPtr) As Integer Implements IVideoWindow.put_Owner
            Return ErrorCodes.S_OK
        End Function
#End Region

    End Class
#End Region

End Namespace
