' Wraps DirectShow and DirectShowLib COM calls: it lists the compressors of a category, finds and
' connects filter pins, and reads a media file's video and audio formats. GetCompressors turns
' each moniker from the system device enumerator into a CompressorContainer. That container reads
' the friendly name up front, binds the filter only on first use, and can drive a quality dialog
' through the filter's pins. The pin helpers all walk IEnumPins one pin at a time and free each
' PinInfo they query. The two format readers take different routes: MediaDetGetFormats asks a
' MediaDet object stream by stream, while GetVideoFormat_UsingGraph renders the file into a graph
' and reads the connection type at the renderer's input pin.
Imports System.Runtime.InteropServices
Imports System.Text
Imports DirectShowLib
Imports System.Runtime.InteropServices.ComTypes

Public Class DSUtil
    ''' <summary>
    ''' Success HRESULT. Loops compare the enumerators' Next results with it, so S_FALSE, which ends
    ''' an enumeration, stops them.
    ''' </summary>
    Private Const S_OK As Integer = 0
    ''' <summary>
    ''' Interface identifiers passed to BindToStorage and BindToObject to ask a moniker for its
    ''' property bag, filter or media object interface.
    ''' </summary>
    Private Const IID_IPropertyBag As String = "55272A00-42CB-11CE-8135-00AA004BB851"
    Private Const IID_IBaseFilter As String = "56a86895-0ad4-11ce-b03a-0020af0ba770"
    Private Const IID_IMediaObject As String = "d8ad0f58-5494-4102-97c5-ec798e59bcf4"

    ''' <summary>
    ''' Holds one moniker from a category enumeration. The moniker is kept so the filter can be
    ''' bound later, while the name and media object are fetched once in the constructor.
    ''' </summary>
    Public Class CompressorContainer
        Private wDisplayName As String
        Private pMoniker As ComTypes.IMoniker
        Private wFilter As IBaseFilter
        Private wMediaObject As DMO.IMediaObject
        Private wFilterCategory As Guid
        Public ReadOnly Property DisplayName() As String
            Get
                Return wDisplayName
            End Get
        End Property

        Public ReadOnly Property CompressorCategory() As Guid
            Get
                Return wFilterCategory
            End Get
        End Property

        Public ReadOnly Property MediaObject() As DMO.IMediaObject
            Get
                Return wMediaObject
            End Get
        End Property
        ''' <summary>
        ''' Lets the container go straight into list controls, which show the friendly name. This is
        ''' Nothing when the property bag gave no readable FriendlyName.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
        ''' <summary>
        ''' Binds lazily and caches the result. When binding fails, GetFilter returns Nothing, so
        ''' the cache stays empty and every later access tries to bind again.
        ''' </summary>
        Public ReadOnly Property Filter() As IBaseFilter
            Get
                If wFilter Is Nothing Then
                    wFilter = GetFilter()
                End If
                Return wFilter
            End Get
        End Property
        ''' <summary>
        ''' Returns True only when a pin exposes IAMVideoCompression, GetInfo succeeds and the
        ''' compressor reports the quality capability, whether or not the user confirms the dialog.
        ''' Every other path gives False.
        ''' </summary>
        Public Function ShowQualityDialog(ownerForm As Form) As Boolean
            Dim hr As Integer
            Dim vidcompPtr As IAMVideoCompression

            Dim pEnumPin As IEnumPins
            ' Next is asked for one pin at a time, so only element 0 is ever filled.
            Dim pPin(0 To 1) As IPin

            If Filter Is Nothing Then Return False
            hr = Filter.EnumPins(pEnumPin)

            If Not hr = S_OK Then
                Return False
            End If

            ' Casting a COM pin to IAMVideoCompression queries for that interface. A pin without
            ' it throws InvalidCastException, which is swallowed so the walk moves on, and the
            ' first pin that casts ends the loop.
            While pEnumPin.Next(1, pPin, Nothing) = S_OK

                Try
                    vidcompPtr = pPin(0)
                    Exit While
                Catch ex As Exception
                    vidcompPtr = Nothing
                End Try

            End While

            If Not vidcompPtr Is Nothing Then
                Dim Title As StringBuilder
                Dim Description As StringBuilder

                Dim DefaultKeyFrame, DefaultPFrameRate As Integer
                Dim Quality As Double
                Dim DefaultQuality As Double
                Dim Capabilities As Integer
                Dim LengthTitle, LengthDescription As Integer

                ' The first call passes no buffers and only learns the title and description
                ' lengths; the second call fills StringBuilders sized from those lengths.
                hr = vidcompPtr.GetInfo(Nothing, LengthTitle, Nothing, LengthDescription, DefaultKeyFrame, DefaultPFrameRate, DefaultQuality, Capabilities)

                Title = New StringBuilder(LengthTitle)
                Description = New StringBuilder(LengthDescription)

                hr = vidcompPtr.GetInfo(Title, LengthTitle, Description, LengthDescription, DefaultKeyFrame, DefaultPFrameRate, DefaultQuality, Capabilities)


                If Not (hr = S_OK) Then
                    Return False
                End If

                If (Capabilities And CompressionCaps.CanQuality) <> 0 Then
                    hr = vidcompPtr.get_Quality(Quality)

                    ' A failed read or a negative quality falls back to the compressor's default
                    ' quality.
                    If Not (hr = S_OK) Or (Quality < 0) Then
                        Quality = DefaultQuality
                    End If


                    Dim SelectQualityForm As New frmVideoQuality()

                    SelectQualityForm.Label1.Text = Description.ToString
                    SelectQualityForm.Label2.Text = Title.ToString
                    ' Quality runs from 0 to 1 and the track bar uses hundredths, so 0.75 shows as
                    ' 75, and a chosen 60 is written back as 0.6.
                    SelectQualityForm.TrackBar1.Value = CInt((Quality * 100))

                    If SelectQualityForm.ShowDialog(ownerForm) = DialogResult.OK Then
                        hr = vidcompPtr.put_Quality(SelectQualityForm.TrackBar1.Value / 100)
                        If Not hr = S_OK Then MsgBox("Error setting quality")
                    End If

                    Return True
                End If

                Return False
            End If

        End Function
        ''' <summary>
        ''' Reads FriendlyName from the moniker's property bag and tries to bind a DMO media object;
        ''' a moniker that is not a DMO leaves MediaObject as Nothing. MajorType is only stored, as
        ''' the category the moniker came from.
        ''' </summary>
        Public Sub New(pMoniker As ComTypes.IMoniker, MajorType As Guid)
            Me.pMoniker = pMoniker
            Dim hr As Integer
            Dim pPropertyBag As IPropertyBag
            pMoniker.BindToStorage(Nothing, Nothing, New Guid(IID_IPropertyBag), pPropertyBag)

            Dim pVal As Object
            hr = pPropertyBag.Read("FriendlyName", pVal, Nothing)
            If hr = S_OK Then
                wDisplayName = CStr(pVal)
            End If
            Try
                pMoniker.BindToObject(Nothing, Nothing, New Guid(IID_IMediaObject), wMediaObject)
            Catch ex As Exception
                wMediaObject = Nothing
            End Try
            wFilterCategory = MajorType
        End Sub

        ''' <summary>
        ''' Any binding error is swallowed, so Nothing means the moniker could not produce a filter.
        ''' </summary>
        Private Function GetFilter() As IBaseFilter
            Dim wFilter As IBaseFilter
            Try
                pMoniker.BindToObject(Nothing, Nothing, New Guid(IID_IBaseFilter), wFilter)
            Catch ex As Exception
            End Try
            Return wFilter
        End Function

    End Class
#Region "Categories"
    Private Const CLSID_Colour As String = "1643e180-90f5-11ce-97d5-00aa0055595a"
    Private Const CLSID_WMAsfWriter As String = "7c23220e-55bb-11d3-8b16-00c04fb6bd3d"
#End Region
    ''' <summary>
    ''' Enumerates the category given by compType and wraps each moniker in enumerator order. An
    ''' empty category gives an empty list.
    ''' </summary>
    Public Shared Function GetCompressors(compType As Guid) As System.Collections.Generic.List(Of CompressorContainer)
        Dim list As New System.Collections.Generic.List(Of CompressorContainer)
        Dim followPtr As IntPtr
        Dim pEnum As IEnumMoniker
        Dim pMoniker(1) As IMoniker
        Dim pDevEnum As ICreateDevEnum

        Const CLSID_SystemDeviceEnum As String = "62BE5D10-60EB-11d0-BD3B-00A0C911CE86"
        Dim SystemDeviceEnumGuid As New Guid(CLSID_SystemDeviceEnum)

        pDevEnum = New CreateDevEnum
        ' For an empty category the enumerator comes back as Nothing, which the loop guard checks
        ' before calling Next.
        pDevEnum.CreateClassEnumerator(compType, pEnum, 0)

        Do While pEnum IsNot Nothing AndAlso pEnum.Next(1, pMoniker, followPtr) = S_OK
            list.Add(New CompressorContainer(pMoniker(0), compType))
        Loop
        ' Only the device enumerator is released here; the monikers stay alive inside the
        ' containers.
        If Marshal.IsComObject(pDevEnum) Then Marshal.ReleaseComObject(pDevEnum)
        Return list
    End Function

    Public Shared Function CreateASFWriter_Filter() As IBaseFilter
        Return CType(New WMAsfWriter(), IBaseFilter)
    End Function

    Public Shared Sub PrintDMOInputTypes(wGuid As Guid)
        Dim hr As Integer
        Const nTypes As Integer = 20
        ' VB array bounds are upper bounds, so each array holds nTypes + 1 = 21 entries, while
        ' DMOGetTypes is told it may write 20.
        Dim pInputTypes(nTypes) As DirectShowLib.DMO.DMOPartialMediatype
        Dim nInputTypes As Integer
        Dim pOutputTypes(nTypes) As DirectShowLib.DMO.DMOPartialMediatype
        Dim nOutputTypes As Integer
        Dim Names As New Text.StringBuilder


        hr = DirectShowLib.DMO.DMOUtils.DMOGetName(wGuid, Names)

        hr = DirectShowLib.DMO.DMOUtils.DMOGetTypes(wGuid, _
            nTypes, nInputTypes, pInputTypes, _
            nTypes, nOutputTypes, pOutputTypes)

        For i As Integer = 0 To nInputTypes
        Next
    End Sub

    ''' <summary>
    ''' Queries each filter's info until Next stops returning S_OK. ThrowExceptionForHR only throws
    ''' for negative HRESULTs, so an empty graph, where the first Next gives S_FALSE, passes with no
    ''' iterations.
    ''' </summary>
    Public Shared Sub DisplayGraphFilters(pGraph As IGraphBuilder, Optional Title As String = "-- Filters")
        Dim hr As Integer
        Dim pEnum As IEnumFilters
        Dim pFilter(10) As IBaseFilter
        Dim nFetched As UInt32
        Dim LastHR As Integer = -1
        hr = pGraph.EnumFilters(pEnum)
        hr = pEnum.Next(1, pFilter, Nothing)
        DsError.ThrowExceptionForHR(hr)

        While hr = S_OK
            Dim fi As FilterInfo
            pFilter(0).QueryFilterInfo(fi)
            ' QueryFilterInfo hands back a counted reference to the graph, which is released at
            ' once so no pass leaves one behind.
            If fi.pGraph IsNot Nothing Then Marshal.ReleaseComObject(fi.pGraph)
            hr = pEnum.Next(1, pFilter, Nothing)
        End While

    End Sub

    ''' <summary>
    ''' Walks every pin and frees each PinInfo, which releases the owning-filter reference that
    ''' QueryPinInfo adds.
    ''' </summary>
    Public Shared Sub DisplayPins(wFilter As IBaseFilter, Optional Title As String = "--")
        Dim hr As Integer
        Dim pEnum As IEnumPins
        Dim pPin(10) As IPin

        hr = wFilter.EnumPins(pEnum)
        DsError.ThrowExceptionForHR(hr)


        While 0 = pEnum.Next(1, pPin, Nothing)
            Dim pinfo As PinInfo
            hr = pPin(0).QueryPinInfo(pinfo)
            DsUtils.FreePinInfo(pinfo)
        End While
    End Sub

    ''' <summary>
    ''' Returns the first pin, in enumeration order, that lists any media type with a Video or
    ''' Stream major type, and sets PinName to its name. When no pin matches, it returns Nothing and
    ''' leaves PinName unchanged. Each enumerated media type is freed before moving on or returning.
    ''' </summary>
    Public Shared Function GetVideoPin(wFilter As IBaseFilter, ByRef PinName As String) As IPin
        Dim hr As Integer
        Dim pEnum As IEnumPins
        Dim pPin(10) As IPin

        hr = wFilter.EnumPins(pEnum)
        DsError.ThrowExceptionForHR(hr)


        While 0 = pEnum.Next(1, pPin, Nothing)
            Dim pinfo As PinInfo
            hr = pPin(0).QueryPinInfo(pinfo)
            Dim pEnum2 As IEnumMediaTypes
            hr = pPin(0).EnumMediaTypes(pEnum2)
            Dim amt(10) As AMMediaType
            While 0 = pEnum2.Next(1, amt, Nothing)
                If amt(0).majorType = MediaType.Video _
                    OrElse amt(0).majorType = MediaType.Stream Then
                    DsUtils.FreeAMMediaType(amt(0))

                    PinName = pinfo.name
                    DsUtils.FreePinInfo(pinfo)
                    Return pPin(0)
                End If
                DsUtils.FreeAMMediaType(amt(0))

            End While
            DsUtils.FreePinInfo(pinfo)
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' True as soon as one of the pin's enumerated media types has CompareType as its major type.
    ''' The media type and the PinInfo are freed on either exit.
    ''' </summary>
    Public Shared Function IsPinType(pPin As IPin, CompareType As Guid) As Boolean
        Dim hr As Integer
        Dim pEnum As IEnumMediaTypes
        Dim amt(10) As AMMediaType

        Dim pinfo As PinInfo
        hr = pPin.QueryPinInfo(pinfo)
        hr = pPin.EnumMediaTypes(pEnum)

        While 0 = pEnum.Next(1, amt, Nothing)
            If amt(0).majorType = CompareType Then
                DsUtils.FreeAMMediaType(amt(0))
                DsUtils.FreePinInfo(pinfo)
                Return True
            End If
            DsUtils.FreeAMMediaType(amt(0))
        End While
        DsUtils.FreePinInfo(pinfo)
        Return False
    End Function

    ''' <summary>
    ''' Same walk as GetVideoPin, with Audio in place of Video. Stream types match both, so a filter
    ''' whose only pin carries Stream types gives that pin to both calls.
    ''' </summary>
    Public Shared Function GetAudioPin(wFilter As IBaseFilter, ByRef PinName As String) As IPin
        Dim hr As Integer
        Dim pEnum As IEnumPins
        Dim pPin(10) As IPin

        hr = wFilter.EnumPins(pEnum)
        DsError.ThrowExceptionForHR(hr)


        While 0 = pEnum.Next(1, pPin, Nothing)
            Dim pinfo As PinInfo
            hr = pPin(0).QueryPinInfo(pinfo)
            Dim pEnum2 As IEnumMediaTypes
            hr = pPin(0).EnumMediaTypes(pEnum2)
            Dim amt(10) As AMMediaType
            While 0 = pEnum2.Next(1, amt, Nothing)
                If amt(0).majorType = MediaType.Audio _
                    OrElse amt(0).majorType = MediaType.Stream Then
                    DsUtils.FreeAMMediaType(amt(0))

                    PinName = pinfo.name
                    DsUtils.FreePinInfo(pinfo)
                    Return pPin(0)
                End If
                DsUtils.FreeAMMediaType(amt(0))

            End While
            DsUtils.FreePinInfo(pinfo)
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first pin whose direction matches, for example the first input pin of a
    ''' renderer, or Nothing when the filter has none.
    ''' </summary>
    Public Shared Function GetPinByType(wFilter As IBaseFilter, Direction As PinDirection) As IPin
        Dim hr As Integer
        Dim pEnum As IEnumPins
        Dim pPin(10) As IPin

        hr = wFilter.EnumPins(pEnum)
        DsError.ThrowExceptionForHR(hr)


        While 0 = pEnum.Next(1, pPin, Nothing)
            Dim pinfo As PinInfo
            hr = pPin(0).QueryPinInfo(pinfo)

            If pinfo.dir = Direction Then
                DsUtils.FreePinInfo(pinfo)
                Return pPin(0)
            End If

            DsUtils.FreePinInfo(pinfo)
        End While
        Return Nothing
    End Function
    ''' <summary>
    ''' Finds the first pin with each given name and asks the graph builder to connect them, which
    ''' may insert intermediate filters. Returns -1 when either name is not found, otherwise the
    ''' HRESULT from Connect.
    ''' </summary>
    Public Shared Function ConnectFilters(pGraph As IGraphBuilder, OutFilter As IBaseFilter, OutPinName As String, _
                                          DestFilter As IBaseFilter, DestPinName As String) As Integer
        Dim hr As Integer
        Dim pDestPin As IPin
        Dim pSrcPin As IPin

        Dim pEnum As IEnumPins
        Dim pPin(10) As IPin

        hr = OutFilter.EnumPins(pEnum)
        DsError.ThrowExceptionForHR(hr)


        While 0 = pEnum.Next(1, pPin, Nothing)
            Dim pinfo As PinInfo
            hr = pPin(0).QueryPinInfo(pinfo)
            ' Freeing the PinInfo releases only its filter reference; name is a managed string and
            ' stays readable for the comparison below.
            DsUtils.FreePinInfo(pinfo)

            If pinfo.name = OutPinName Then
                pSrcPin = pPin(0)
                Exit While
            End If
        End While
        If pSrcPin Is Nothing Then Return -1

        ' pEnum is reused here for the destination filter's pins.
        hr = DestFilter.EnumPins(pEnum)
        DsError.ThrowExceptionForHR(hr)

        While 0 = pEnum.Next(1, pPin, Nothing)
            Dim pinfo As PinInfo
            hr = pPin(0).QueryPinInfo(pinfo)
            DsUtils.FreePinInfo(pinfo)

            If pinfo.name = DestPinName Then
                pDestPin = pPin(0)
                Exit While
            End If
        End While

        If pDestPin Is Nothing Then Return -1

        Return pGraph.Connect(pSrcPin, pDestPin)

    End Function


    ''' <summary>
    ''' Loads wFile into a MediaDet and scans every stream. A VideoInfo stream sets VideoFormat and
    ''' a WaveEx stream sets AudioFormat; each of those also sets Length, so with several matching
    ''' streams the last one wins. Returns 0 after the scan, or the first failing HRESULT, and the
    ''' Finally block releases the MediaDet on every exit. Matching media types go to the caller
    ''' without being freed here.
    ''' </summary>
    Public Shared Function MediaDetGetFormats(wFile As String, ByRef VideoFormat As AMMediaType, ByRef AudioFormat As AMMediaType, ByRef Length As Double) As Integer
        Dim hr As Integer
        Dim streams As Integer
        Dim oDet As DES.IMediaDet
        Dim oMediaDet As New DirectShowLib.DES.MediaDet
        oDet = oMediaDet
        Try

        hr = oDet.put_Filename(wFile)
        DsError.ThrowExceptionForHR(hr)
        ' ThrowExceptionForHR has already thrown for negative codes, so this only returns positive
        ' codes such as S_FALSE.
        If hr <> S_OK Then
            Return hr
        End If

        Dim found As Boolean = False
        hr = oDet.get_OutputStreams(streams)

        ' An Integer used as a condition is True when non-zero, so any code other than S_OK
        ' returns, S_FALSE included.
        If hr Then
            Return hr
        Else
            For i As Integer = 0 To streams - 1
                Dim mt As DirectShowLib.AMMediaType

                ' A failure to select a stream ends the scan early, yet the function still returns
                ' 0 with whatever formats were found.
                hr = oDet.put_CurrentStream(i)
                If hr Then
                    Exit For
                End If

                Dim streamType As Guid
                oDet.get_StreamType(streamType)

                mt = New DirectShowLib.AMMediaType()
                hr = oDet.get_StreamMediaType(mt)

                If (hr = 0) Then
                    '//  Video streams.

                    If mt.formatType = DirectShowLib.FormatType.VideoInfo Then

                        VideoFormat = mt
                        oDet.get_StreamLength(Length)


                        '//  Audio streams.

                    ElseIf mt.formatType = DirectShowLib.FormatType.WaveEx Then
                        oDet.get_StreamLength(Length)
                        AudioFormat = mt


                    End If
                Else
                    Return hr
                End If
            Next i
            Return 0
        End If
        Finally
            If Marshal.IsComObject(oMediaDet) Then Marshal.ReleaseComObject(oMediaDet)
        End Try


    End Function

    ''' <summary>
    ''' Renders VideoFile into a fresh graph, finds the filter named Video Renderer and copies the
    ''' media type on its connected input pin into VideoFormat, then rewrites parts of the header. A
    ''' RenderFile or FindFilterByName failure code is returned as it is. A connection type other
    ''' than VideoInfo returns 0 with VideoFormat untouched, and the graph is released on both
    ''' exits.
    ''' </summary>
    Public Shared Function GetVideoFormat_UsingGraph(VideoFile As String, ByRef VideoFormat As AMMediaType) As Integer
        Dim hr As Integer
        Dim oFilterGraph As DirectShowLib.FilterGraph = New DirectShowLib.FilterGraph()
        Dim oFilterGraph2 As IFilterGraph2 = CType(oFilterGraph, IFilterGraph2)
        Dim oMediaControl As IMediaControl = CType(oFilterGraph, IMediaControl)
        Dim oEvent As IMediaEvent = CType(oFilterGraph, IMediaEvent)


        Try
            hr = oFilterGraph2.RenderFile(VideoFile, Nothing)
            DsError.ThrowExceptionForHR(hr)

        Catch ex As Exception
            If Marshal.IsComObject(oFilterGraph) Then Marshal.ReleaseComObject(oFilterGraph)
            ' hr was assigned before ThrowExceptionForHR threw, so the failing RenderFile code is
            ' what gets returned.
            Return hr
        End Try

        DSUtil.DisplayGraphFilters(oFilterGraph2)

        Dim VideoRenderer As IBaseFilter
        hr = oFilterGraph2.FindFilterByName("Video Renderer", VideoRenderer)

        If hr = S_OK Then
            Dim pin As IPin
            Dim mt As AMMediaType

            pin = GetPinByType(VideoRenderer, PinDirection.Input)
            mt = New AMMediaType

            hr = pin.ConnectionMediaType(mt)
            If hr = 0 AndAlso mt.formatType = FormatType.VideoInfo Then
                VideoFormat = mt
                With VideoFormat
                    ' 88 bytes is the size of a VIDEOINFOHEADER: two 16-byte rects, two 4-byte
                    ' rates, an 8-byte frame time and a 40-byte BITMAPINFOHEADER.
                    .formatSize = 88
                    .formatType = FormatType.VideoInfo
                End With

                Dim Vih As VideoInfoHeader
                Vih = New VideoInfoHeader()
                ' The header is copied out of the unmanaged format block, edited, then written
                ' back into the same block.
                Marshal.PtrToStructure(VideoFormat.formatPtr, Vih)

                With Vih.BmiHeader
                    ' Width and height are taken from the source rect's right and bottom, so a
                    ' rect of 0,0,640,480 gives 640x480. An empty rect keeps the header's values.
                    If Vih.SrcRect.right > Vih.SrcRect.left AndAlso Vih.SrcRect.bottom > Vih.SrcRect.top Then
                        .Width = Vih.SrcRect.right
                        .Height = Vih.SrcRect.bottom
                    End If
                    ' Palette counts and pixels per metre are zeroed and Size is set to 40, the
                    ' size of a BITMAPINFOHEADER, so the header keeps no palette or resolution
                    ' data from the source.
                    .ClrImportant = 0
                    .ClrUsed = 0
                    .Size = 40
                    .XPelsPerMeter = 0
                    .YPelsPerMeter = 0
                End With
                ' Writes the edited header back over the original in VideoFormat's format block,
                ' which is handed to the caller.
                Marshal.StructureToPtr(Vih, VideoFormat.formatPtr, True)
            ElseIf hr = S_OK Then
                ' The connection type was read but is not VideoInfo, so its format block is freed
                ' here and not handed back.
                DsUtils.FreeAMMediaType(mt)
            End If

        End If


        If Marshal.IsComObject(oFilterGraph) Then Marshal.ReleaseComObject(oFilterGraph)
        Return hr

    End Function

End Class
