' Stand-in for DirectShowLib (the .NET interop library for Microsoft DirectShow): the GUIDs, structures,
' enums, interfaces and helper classes that VideoTools and Main call. COM does not exist under
' Mono, so the interfaces are plain .NET interfaces, implemented by the filters of FilterGraph.vb.
Imports System.Runtime.InteropServices
Imports System.Text

Namespace DirectShowLib

#Region "GUIDs"
    Public NotInheritable Class MediaType
        Public Shared ReadOnly Video As New Guid("73646976-0000-0010-8000-00AA00389B71")
        Public Shared ReadOnly Audio As New Guid("73647561-0000-0010-8000-00AA00389B71")
        Public Shared ReadOnly Stream As New Guid("e436eb83-524f-11ce-9f53-0020af0ba770")
    End Class

    Public NotInheritable Class MediaSubType
        Public Shared ReadOnly RGB24 As New Guid("e436eb7d-524f-11ce-9f53-0020af0ba770")
        Public Shared ReadOnly PCM As New Guid("00000001-0000-0010-8000-00AA00389B71")
    End Class

    Public NotInheritable Class FormatType
        Public Shared ReadOnly VideoInfo As New Guid("05589f80-c356-11ce-bf01-00aa0055595a")
        Public Shared ReadOnly WaveEx As New Guid("05589f81-c356-11ce-bf01-00aa0055595a")
    End Class
#End Region

#Region "Structures"
    ''' <summary>
    ''' A media type. formatPtr points to a VideoInfoHeader or WaveFormatEx block of formatSize
    ''' bytes, allocated with AllocCoTaskMem.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class AMMediaType
        ''' <summary>
        ''' Only five AM_MEDIA_TYPE fields are here. DirectShowLib's class also has
        ''' fixedSizeSamples, temporalCompression, sampleSize and unkPtr, so this sequential layout
        ''' does not match the native structure.
        ''' </summary>
        Public majorType As Guid
        Public subType As Guid
        Public formatType As Guid
        Public formatSize As Integer
        Public formatPtr As IntPtr
    End Class

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure DsRect
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure BitmapInfoHeader
        Public Size As Integer
        Public Width As Integer
        Public Height As Integer
        Public Planes As Short
        Public BitCount As Short
        Public Compression As Integer
        Public ImageSize As Integer
        Public XPelsPerMeter As Integer
        Public YPelsPerMeter As Integer
        Public ClrUsed As Integer
        Public ClrImportant As Integer
    End Structure

    ''' <summary>
    ''' VIDEOINFOHEADER, 88 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class VideoInfoHeader
        Public SrcRect As DsRect
        Public TargetRect As DsRect
        Public BitRate As Integer
        Public BitErrorRate As Integer
        Public AvgTimePerFrame As Long
        Public BmiHeader As BitmapInfoHeader
    End Class

    ''' <summary>
    ''' WAVEFORMATEX, 18 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=2)> _
    Public Class WaveFormatEx
        Public wFormatTag As Short
        Public nChannels As Short
        Public nSamplesPerSec As Integer
        Public nAvgBytesPerSec As Integer
        Public nBlockAlign As Short
        Public wBitsPerSample As Short
        Public cbSize As Short
    End Class

    Public Structure PinInfo
        Public filter As IBaseFilter
        Public dir As PinDirection
        Public name As String
    End Structure

    Public Structure FilterInfo
        Public achName As String
        Public pGraph As IGraphBuilder
    End Structure

    ''' <summary>
    ''' A 64-bit time in 100 ns units that may be passed as Nothing.
    ''' </summary>
    Public Class DsLong
        Private wValue As Long
        Public Sub New(ByVal Value As Long)
            wValue = Value
        End Sub
        Public Function ToInt64() As Long
            Return wValue
        End Function
        Public Shared Widening Operator CType(ByVal Value As Long) As DsLong
            Return New DsLong(Value)
        End Operator
    End Class
#End Region

#Region "Enums"
    Public Enum PinDirection
        Input = 0
        Output = 1
    End Enum

    <Flags()> _
    Public Enum AMSeekingSeekingCapabilities
        ''' <summary>
        ''' Only two AM_SEEKING capability flags are defined here, while DirectShowLib's enum also
        ''' holds others, such as CanSeekForwards and CanGetCurrentPos.
        ''' </summary>
        CanSeekAbsolute = &H1
        CanGetDuration = &H20
    End Enum

    <Flags()> _
    Public Enum AMSeekingSeekingFlags
        NoPositioning = 0
        AbsolutePositioning = 1
    End Enum

    Public Enum EventCode
        Complete = 1
        UserAbort = 2
    End Enum

    Public Enum FilterState
        Stopped = 0
        Paused = 1
        Running = 2
    End Enum

    <Flags()> _
    Public Enum WindowStyle
        Child = &H40000000
    End Enum

    <Flags()> _
    Public Enum CompressionCaps
        CanQuality = 1
    End Enum
#End Region

#Region "Interfaces"
    Public Interface IBaseFilter
        Function EnumPins(ByRef ppEnum As IEnumPins) As Integer
        Function QueryFilterInfo(ByRef pInfo As FilterInfo) As Integer
    End Interface

    Public Interface IEnumPins
        Function [Next](ByVal cPins As Integer, ByVal ppPins As IPin(), ByVal pcFetched As IntPtr) As Integer
    End Interface

    Public Interface IEnumMediaTypes
        Function [Next](ByVal cMediaTypes As Integer, ByVal ppMediaTypes As AMMediaType(), ByVal pcFetched As IntPtr) As Integer
    End Interface

    Public Interface IEnumFilters
        Function [Next](ByVal cFilters As Integer, ByVal ppFilter As IBaseFilter(), ByVal pcFetched As IntPtr) As Integer
    End Interface

    Public Interface IPin
        Function Connect(ByVal pReceivePin As IPin, ByVal pmt As AMMediaType) As Integer
        Function Disconnect() As Integer
        Function ConnectedTo(ByRef ppPin As IPin) As Integer
        Function ConnectionMediaType(ByVal pmt As AMMediaType) As Integer
        Function QueryPinInfo(ByRef pInfo As PinInfo) As Integer
        Function EnumMediaTypes(ByRef ppEnum As IEnumMediaTypes) As Integer
    End Interface

    Public Interface IGraphBuilder
        ''' <summary>
        ''' This is a reduced member list. DirectShowLib's IGraphBuilder also has Render, Reconnect,
        ''' Disconnect, SetDefaultSyncSource and more, and the other interfaces here are trimmed the
        ''' same way.
        ''' </summary>
        Function AddFilter(ByVal pFilter As IBaseFilter, ByVal pName As String) As Integer
        Function RemoveFilter(ByVal pFilter As IBaseFilter) As Integer
        Function EnumFilters(ByRef ppEnum As IEnumFilters) As Integer
        Function FindFilterByName(ByVal pName As String, ByRef ppFilter As IBaseFilter) As Integer
        Function Connect(ByVal ppinOut As IPin, ByVal ppinIn As IPin) As Integer
        Function RenderFile(ByVal lpcwstrFile As String, ByVal lpcwstrPlayList As String) As Integer
        Function AddSourceFilter(ByVal lpcwstrFileName As String, ByVal lpcwstrFilterName As String, ByRef ppFilter As IBaseFilter) As Integer
    End Interface

    Public Interface IFilterGraph2
        Inherits IGraphBuilder
    End Interface

    ''' <summary>
    ''' This interface has no members, unlike DirectShowLib's IReferenceClock with GetTime and
    ''' AdviseTime, so a clock given to SetSyncSource cannot be queried.
    ''' </summary>
    Public Interface IReferenceClock
    End Interface

    Public Interface IMediaFilter
        Function SetSyncSource(ByVal pClock As IReferenceClock) As Integer
    End Interface

    Public Interface IMediaControl
        Function Run() As Integer
        Function Pause() As Integer
        Function [Stop]() As Integer
        Function GetState(ByVal msTimeout As Integer, ByRef pfs As FilterState) As Integer
    End Interface

    Public Interface IMediaEvent
        Function GetEvent(ByRef lEventCode As EventCode, ByRef lParam1 As IntPtr, ByRef lParam2 As IntPtr, ByVal msTimeout As Integer) As Integer
        Function FreeEventParams(ByVal lEvCode As EventCode, ByVal lParam1 As IntPtr, ByVal lParam2 As IntPtr) As Integer
    End Interface

    Public Interface IMediaSeeking
        Function GetCapabilities(ByRef pCapabilities As AMSeekingSeekingCapabilities) As Integer
        Function GetDuration(ByRef pDuration As Long) As Integer
        Function GetCurrentPosition(ByRef pCurrent As Long) As Integer
        Function SetPositions(ByVal pCurrent As DsLong, ByVal dwCurrentFlags As AMSeekingSeekingFlags, ByVal pStop As DsLong, ByVal dwStopFlags As AMSeekingSeekingFlags) As Integer
    End Interface

    Public Interface IVideoWindow
        Function put_Caption(ByVal caption As String) As Integer
        Function put_WindowStyle(ByVal windowStyle As WindowStyle) As Integer
        Function put_Left(ByVal left As Integer) As Integer
        Function put_Width(ByVal width As Integer) As Integer
        Function get_Width(ByRef pWidth As Integer) As Integer
        Function put_Top(ByVal top As Integer) As Integer
        Function put_Height(ByVal height As Integer) As Integer
        Function get_Height(ByRef pHeight As Integer) As Integer
        Function put_Owner(ByVal owner As IntPtr) As Integer
    End Interface

    ''' <summary>
    ''' This interface has no members, unlike DirectShowLib's IMediaSample with GetPointer and
    ''' GetTime, so SampleCB cannot reach a sample's bytes through it.
    ''' </summary>
    Public Interface IMediaSample
    End Interface

    Public Interface ISampleGrabberCB
        Function SampleCB(ByVal SampleTime As Double, ByVal pSample As IMediaSample) As Integer
        Function BufferCB(ByVal SampleTime As Double, ByVal pBuffer As IntPtr, ByVal BufferLen As Integer) As Integer
    End Interface

    Public Interface ISampleGrabber
        Function SetOneShot(ByVal OneShot As Boolean) As Integer
        Function SetMediaType(ByVal pmt As AMMediaType) As Integer
        Function GetConnectedMediaType(ByVal pmt As AMMediaType) As Integer
        Function SetBufferSamples(ByVal BufferThem As Boolean) As Integer
        Function SetCallback(ByVal pCallback As ISampleGrabberCB, ByVal WhichMethodToCallback As Integer) As Integer
    End Interface

    Public Interface IAMVideoCompression
        Function put_Quality(ByVal Quality As Double) As Integer
        Function get_Quality(ByRef pQuality As Double) As Integer
        Function GetInfo(ByVal pszVersion As StringBuilder, ByRef pcbVersion As Integer, ByVal pszDescription As StringBuilder, ByRef pcbDescription As Integer, _
                         ByRef pDefaultKeyFrameRate As Integer, ByRef pDefaultPFramesPerKey As Integer, ByRef pDefaultQuality As Double, ByRef pCapabilities As CompressionCaps) As Integer
    End Interface

    Public Interface ICreateDevEnum
        Function CreateClassEnumerator(ByVal clsidDeviceClass As Guid, ByRef ppEnumMoniker As ComTypes.IEnumMoniker, ByVal dwFlags As Integer) As Integer
    End Interface

    Public Interface IPropertyBag
        Function Read(ByVal pszPropName As String, ByRef pVar As Object, ByVal pErrorLog As Object) As Integer
    End Interface
#End Region

#Region "Helpers"
    Public NotInheritable Class DsError
        ''' <summary>
        ''' Throws for a failure code (negative HRESULT); success codes pass.
        ''' </summary>
        Public Shared Sub ThrowExceptionForHR(ByVal hr As Integer)
            If hr < 0 Then Throw New COMException(ErrorCodes.Message(hr), hr)
        End Sub
    End Class

    Public NotInheritable Class DsUtils
        ''' <summary>
        ''' QueryPinInfo adds no reference here, so there is nothing to release.
        ''' </summary>
        Public Shared Sub FreePinInfo(ByVal pinInfo As PinInfo)
        End Sub

        ''' <summary>
        ''' Frees the media type's format block and clears it.
        ''' </summary>
        Public Shared Sub FreeAMMediaType(ByVal mediaType As AMMediaType)
            If mediaType Is Nothing Then Return
            ' The block is freed by testing formatPtr. DirectShowLib's version tests formatSize
            ' instead and also releases unkPtr, which this class lacks.
            If mediaType.formatPtr <> IntPtr.Zero Then Marshal.FreeCoTaskMem(mediaType.formatPtr)
            mediaType.formatPtr = IntPtr.Zero
            mediaType.formatSize = 0
        End Sub
    End Class

    Public NotInheritable Class DsFindPin
        ''' <summary>
        ''' The iIndex-th pin of the filter in direction vDir, or Nothing.
        ''' </summary>
        Public Shared Function ByDirection(ByVal vSource As IBaseFilter, ByVal vDir As PinDirection, ByVal iIndex As Integer) As IPin
            Dim pEnum As IEnumPins = Nothing
            Dim pins(0) As IPin
            vSource.EnumPins(pEnum)
            ' DirectShowLib's version asks each pin with QueryDirection, which IPin here lacks, so
            ' the direction is read through QueryPinInfo instead.
            While pEnum.Next(1, pins, IntPtr.Zero) = 0
                Dim info As PinInfo
                pins(0).QueryPinInfo(info)
                If info.dir = vDir Then
                    If iIndex = 0 Then Return pins(0)
                    iIndex -= 1
                End If
            End While
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' The HRESULTs that the stand-in returns, with their messages.
    ''' </summary>
    Friend NotInheritable Class ErrorCodes
        Public Const S_OK As Integer = 0
        Public Const S_FALSE As Integer = 1
        Public Const E_ABORT As Integer = &H80004004
        Public Const E_FAIL As Integer = &H80004005
        Public Const E_INVALIDARG As Integer = &H80070057
        Public Const FILE_NOT_FOUND As Integer = &H80070002
        Public Const VFW_E_ALREADY_CONNECTED As Integer = &H80040204
        Public Const VFW_E_NOT_CONNECTED As Integer = &H80040209
        Public Const VFW_E_CANNOT_CONNECT As Integer = &H80040217
        Public Const VFW_E_NOT_FOUND As Integer = &H80040216
        Public Const VFW_E_UNKNOWN_FILE_TYPE As Integer = &H80040240
        Public Const VFW_E_UNSUPPORTED_STREAM As Integer = &H80040265

        Public Shared Function Message(ByVal hr As Integer) As String
            Select Case hr
                Case FILE_NOT_FOUND : Return "The system cannot find the file specified."
                Case VFW_E_UNKNOWN_FILE_TYPE : Return "The media type of this file is not recognized."
                Case VFW_E_UNSUPPORTED_STREAM : Return "The file holds no uncompressed RGB24 video or PCM audio stream."
                Case VFW_E_CANNOT_CONNECT : Return "The pins have no media type in common and cannot be connected."
                Case VFW_E_NOT_CONNECTED : Return "The pin is not connected."
                Case VFW_E_ALREADY_CONNECTED : Return "The pin is already connected."
                Case VFW_E_NOT_FOUND : Return "The object was not found."
                Case Else : Return "Error HRESULT 0x" & hr.ToString("X8")
            End Select
        End Function
    End Class
#End Region

End Namespace
