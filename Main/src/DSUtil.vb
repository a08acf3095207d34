''' <summary>
''' Wraps DirectShow work done through DirectShowLib. It enumerates the filters of a device category
''' into CompressorContainer objects, creates stock filters by CLSID, finds filter pins by name,
''' direction or media major type, connects two pins by name, and reads stream formats from a file
''' with MediaDet. Each pin search pulls pins one at a time from IEnumPins.Next into slot 0 of a
''' small buffer and returns the first match. A CompressorContainer reads its friendly name when it
''' is built, but binds the actual filter only on first use.
''' </summary>
Public Class DSUtil

  Private Const S_OK As Integer = 0
  ''' <summary>
  ''' GUID strings that are turned into Guid values for moniker binding and COM activation below.
  ''' </summary>
  Private Const IID_IPropertyBag As String = "55272A00-42CB-11CE-8135-00AA004BB851"
  Private Const IID_IBaseFilter As String = "56a86895-0ad4-11ce-b03a-0020af0ba770"
  Private Const IID_IMediaObject As String = "d8ad0f58-5494-4102-97c5-ec798e59bcf4"
  Private Const CLSID_Colour As String = "1643e180-90f5-11ce-97d5-00aa0055595a"
  Private Const CLSID_WMAsfWriter As String = "7c23220e-55bb-11d3-8b16-00c04fb6bd3d"

  Public Shared Function GetCompressors(ByVal compType As Guid) As List(Of CompressorContainer)
    Dim enumm As System.Runtime.InteropServices.ComTypes.IEnumMoniker
    Dim monikers(1) As System.Runtime.InteropServices.ComTypes.IMoniker
    Dim fetched As IntPtr
    Dim filters As New List(Of CompressorContainer)
    ' CLSID of the system device enumerator. COM activation of this class yields the
    ' ICreateDevEnum used to list a category.
    Dim iid_sys_dev_enum As New Guid("62BE5D10-60EB-11d0-BD3B-00A0C911CE86")
    Dim devEnum As DirectShowLib.ICreateDevEnum = CType(Activator.CreateInstance(Type.GetTypeFromCLSID(iid_sys_dev_enum)), DirectShowLib.ICreateDevEnum)
    devEnum.CreateClassEnumerator(compType, enumm, 0)
    ' For a category with no entries the enumerator comes back as Nothing, so this guard makes the
    ' result an empty list instead of throwing. Next fetches one moniker into slot 0 and returns 0
    ' while monikers remain.
    Do While (enumm IsNot Nothing AndAlso enumm.Next(1, monikers, fetched) = 0)
      ' The container constructor binds the moniker's property bag at once, so listing a category
      ' also reads every friendly name.
      Dim wrapper = New DSUtil.CompressorContainer(monikers(0), compType)
      filters.Add(wrapper)
    Loop
    ' Only the enumerator is released here; the monikers stay alive inside the returned
    ' containers.
    System.Runtime.InteropServices.Marshal.ReleaseComObject(devEnum)
    Return filters
  End Function

  Public Shared Function CreateColorConverter_Filter() As DirectShowLib.IBaseFilter
    Dim ClsidColour As New Guid(CLSID_Colour)
    ' COM activation by CLSID; the caller holds the new filter and must release it.
    CreateColorConverter_Filter = CType(Activator.CreateInstance(Type.GetTypeFromCLSID(ClsidColour)), DirectShowLib.IBaseFilter)
  End Function

  Public Shared Function CreateASFWriter_Filter() As DirectShowLib.IBaseFilter
    Dim ClsidAsfWriter As New Guid(CLSID_WMAsfWriter)
    CreateASFWriter_Filter = CType(Activator.CreateInstance(Type.GetTypeFromCLSID(ClsidAsfWriter)), DirectShowLib.IBaseFilter)
  End Function

  Public Shared Sub PrintDMOInputTypes(ByVal wGuid As Guid)
    Dim hr As Integer
    Dim InputTypesCount As Integer
    Dim InputTypes(20) As DirectShowLib.DMO.DMOPartialMediatype
    Dim OutputTypesCount As Integer
    Dim OutputTypes(20) As DirectShowLib.DMO.DMOPartialMediatype
    Dim wName As New System.Text.StringBuilder
    hr = DirectShowLib.DMO.DMOUtils.DMOGetName(wGuid, wName)
    ' Asks for at most 20 input and 20 output partial media types, which fits the 21-slot arrays
    ' declared above.
    hr = DirectShowLib.DMO.DMOUtils.DMOGetTypes(wGuid, 20, InputTypesCount, InputTypes, 20, OutputTypesCount, OutputTypes)
    For z As Integer = 0 To InputTypesCount
    Next
  End Sub

  Public Shared Sub DisplayGraphFilters(ByVal pGraph As DirectShowLib.IGraphBuilder, Optional ByVal Title As String = "-- Filters")
    Dim gFilters(10) As DirectShowLib.IBaseFilter
    Dim gEnum As DirectShowLib.IEnumFilters
    Dim hr As Integer
    Dim ulFetched As IntPtr = Nothing
    Dim wFilterInfo As DirectShowLib.FilterInfo
    Dim i As Integer = -1
    hr = pGraph.EnumFilters(gEnum)
    hr = gEnum.Next(1, gFilters, IntPtr.Zero)
    ' ThrowExceptionForHR throws only for failing (negative) HRESULTs. An empty graph gives
    ' S_FALSE here, which skips the loop.
    DirectShowLib.DsError.ThrowExceptionForHR(hr)
    Do While hr = 0
      gFilters(0).QueryFilterInfo(wFilterInfo)
      ' QueryFilterInfo adds a reference to the owning graph, which is released right away so the
      ' graph's count stays balanced.
      If wFilterInfo.pGraph IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(wFilterInfo.pGraph)
      hr = gEnum.Next(1, gFilters, ulFetched)
    Loop
  End Sub

  Public Shared Sub DisplayPins(ByVal wFilter As DirectShowLib.IBaseFilter, Optional ByVal Title As String = "--")
    Dim hr As Integer
    Dim fEnum As DirectShowLib.IEnumPins
    Dim Pins(10) As DirectShowLib.IPin
    hr = wFilter.EnumPins(fEnum)
    DirectShowLib.DsError.ThrowExceptionForHR(hr)
    Dim PinInfo As DirectShowLib.PinInfo
    Do While 0 = fEnum.Next(1, Pins, 0)
      hr = Pins(0).QueryPinInfo(PinInfo)
    Loop
  End Sub

  ''' <summary>
  ''' Returns the first pin that offers any media type whose major type is Video or Stream, and
  ''' writes that pin's name to PinName. When nothing matches, the result is Nothing and PinName
  ''' keeps its old value.
  ''' </summary>
  Public Shared Function GetVideoPin(ByVal wFilter As DirectShowLib.IBaseFilter, ByRef PinName As String) As DirectShowLib.IPin
    Dim hr As Integer
    Dim fEnum As DirectShowLib.IEnumPins
    Dim Pins(10) As DirectShowLib.IPin
    hr = wFilter.EnumPins(fEnum)
    DirectShowLib.DsError.ThrowExceptionForHR(hr)
    Dim wPinInfo As DirectShowLib.PinInfo
    Dim mtEnu As DirectShowLib.IEnumMediaTypes
    Do While 0 = fEnum.Next(1, Pins, 0)
      hr = Pins(0).QueryPinInfo(wPinInfo)
      hr = Pins(0).EnumMediaTypes(mtEnu)
      Dim mt(10) As DirectShowLib.AMMediaType
      Do While 0 = mtEnu.Next(1, mt, 0)
        DirectShowLib.DsUtils.FreeAMMediaType(mt(0))
        If mt(0).majorType = DirectShowLib.MediaType.Video OrElse mt(0).majorType = DirectShowLib.MediaType.Stream Then
          PinName = wPinInfo.name
          Return Pins(0)
        End If
      Loop
    Loop
    Return Nothing
  End Function

  ''' <summary>
  ''' True as soon as any media type enumerated on the pin has a major type equal to CompareType;
  ''' false when the enumeration ends without a match.
  ''' </summary>
  Public Shared Function IsPinType(ByVal pPin As DirectShowLib.IPin, ByVal CompareType As Guid) As Boolean
    Dim hr As Integer
    Dim mtEnu As DirectShowLib.IEnumMediaTypes
    Dim wPinInfo As DirectShowLib.PinInfo
    hr = pPin.QueryPinInfo(wPinInfo)
    hr = pPin.EnumMediaTypes(mtEnu)
    Dim mt(10) As DirectShowLib.AMMediaType
    Do While 0 = mtEnu.Next(1, mt, 0)
      DirectShowLib.DsUtils.FreeAMMediaType(mt(0))
      If mt(0).majorType = CompareType Then Return True
    Loop
    Return False
  End Function

  ''' <summary>
  ''' Like GetVideoPin, but for audio. An Audio major type always matches, while a Stream major type
  ''' matches only when AudioOnlyType is False.
  ''' </summary>
  Public Shared Function GetAudioPin(ByVal wFilter As DirectShowLib.IBaseFilter, ByRef PinName As String, ByVal AudioOnlyType As Boolean) As DirectShowLib.IPin
    Dim hr As Integer
    Dim fEnum As DirectShowLib.IEnumPins
    Dim Pins(10) As DirectShowLib.IPin
    hr = wFilter.EnumPins(fEnum)
    DirectShowLib.DsError.ThrowExceptionForHR(hr)
    Dim wPinInfo As DirectShowLib.PinInfo
    Dim mtEnu As DirectShowLib.IEnumMediaTypes
    Do While 0 = fEnum.Next(1, Pins, 0)
      hr = Pins(0).QueryPinInfo(wPinInfo)
      hr = Pins(0).EnumMediaTypes(mtEnu)
      Dim mt(10) As DirectShowLib.AMMediaType
      Do While 0 = mtEnu.Next(1, mt, 0)
        DirectShowLib.DsUtils.FreeAMMediaType(mt(0))
        If mt(0).majorType = DirectShowLib.MediaType.Audio OrElse _
          (mt(0).majorType = DirectShowLib.MediaType.Stream And AudioOnlyType = False) Then
          PinName = wPinInfo.name
          Return Pins(0)
        End If
      Loop
    Loop
    Return Nothing
  End Function

  ''' <summary>
  ''' Returns the first pin whose direction equals Direction, or Nothing when the filter has no such
  ''' pin.
  ''' </summary>
  Public Shared Function GetPinByType(ByVal wFilter As DirectShowLib.IBaseFilter, ByVal Direction As DirectShowLib.PinDirection) As DirectShowLib.IPin
    Dim hr As Integer
    Dim fEnum As DirectShowLib.IEnumPins
    Dim Pins(10) As DirectShowLib.IPin
    hr = wFilter.EnumPins(fEnum)
    DirectShowLib.DsError.ThrowExceptionForHR(hr)
    Dim wPinInfo As DirectShowLib.PinInfo
    Do While 0 = fEnum.Next(1, Pins, 0)
      hr = Pins(0).QueryPinInfo(wPinInfo)
      If wPinInfo.dir = Direction Then
        Return Pins(0)
      End If
    Loop
    Return Nothing
  End Function

  ''' <summary>
  ''' Looks up the output pin on OutFilter and the destination pin on DestFilter by exact name.
  ''' Returns -1 when either name is missing; otherwise returns the HRESULT of
  ''' IGraphBuilder.Connect, which may add intermediate filters to complete the link.
  ''' </summary>
  Public Shared Function ConnectFilters(ByVal pGraph As DirectShowLib.IGraphBuilder, ByVal OutFilter As DirectShowLib.IBaseFilter, ByVal OutPinName As String, ByVal DestFilter As DirectShowLib.IBaseFilter, ByVal DestPinName As String) As Integer
    Dim hr As Integer
    Dim ipinOut As DirectShowLib.IPin
    Dim ipinDest As DirectShowLib.IPin
    Dim fEnum As DirectShowLib.IEnumPins
    Dim Pins(10) As DirectShowLib.IPin
    hr = OutFilter.EnumPins(fEnum)
    DirectShowLib.DsError.ThrowExceptionForHR(hr)
    Dim PinInfo As DirectShowLib.PinInfo
    Do While 0 = fEnum.Next(1, Pins, 0)
      hr = Pins(0).QueryPinInfo(PinInfo)
      DirectShowLib.DsUtils.FreePinInfo(PinInfo)
      If PinInfo.name = OutPinName Then
        ipinOut = Pins(0) : Exit Do
      End If
    Loop
    If ipinOut Is Nothing Then
      Return -1
    End If
    ' The same enumerator variable is reused for the destination filter's pins.
    hr = DestFilter.EnumPins(fEnum)
    DirectShowLib.DsError.ThrowExceptionForHR(hr)
    Do While 0 = fEnum.Next(1, Pins, 0)
      hr = Pins(0).QueryPinInfo(PinInfo)
      DirectShowLib.DsUtils.FreePinInfo(PinInfo)
      If PinInfo.name = DestPinName Then
        ipinDest = Pins(0) : Exit Do
      End If
    Loop
    If ipinDest Is Nothing Then
      Return -1
    End If
    Return pGraph.Connect(ipinOut, ipinDest)
  End Function

  ''' <summary>
  ''' Loads wFile into a MediaDet and scans every output stream. A stream with a VideoInfo format
  ''' fills VideoFormat and a WaveEx stream fills AudioFormat; other streams are ignored. Length
  ''' takes the value of the last matching stream. Returns 0 after the scan, or the first failing
  ''' HRESULT.
  ''' </summary>
  Public Shared Function MediaDetGetFormats(ByVal wFile As String, ByRef VideoFormat As DirectShowLib.AMMediaType, ByRef AudioFormat As DirectShowLib.AMMediaType, ByRef Length As Double) As Integer
    Dim hr As Integer
    Dim pMediaDet1 As DirectShowLib.DES.IMediaDet
    Dim pMediaDet As New DirectShowLib.DES.MediaDet
    pMediaDet1 = CType(pMediaDet, DirectShowLib.DES.IMediaDet)
    Try
    hr = pMediaDet1.put_Filename(wFile)
    ' A failing HRESULT throws here, so the check below only separates S_OK from other success
    ' codes.
    DirectShowLib.DsError.ThrowExceptionForHR(hr)
    If hr = 0 Then
      Dim SuccessFull As Boolean = False
      Dim pStreams As Integer
      hr = pMediaDet1.get_OutputStreams(pStreams)
      If hr = 0 Then
        For z As Integer = 0 To (pStreams - 1)
          hr = pMediaDet1.put_CurrentStream(z)
          If hr <> 0 Then Exit For
          Dim wTipo As Guid
          pMediaDet1.get_StreamType(wTipo)
          Dim p As New DirectShowLib.AMMediaType 'Save for Audio/Video Type and Size.
          hr = pMediaDet1.get_StreamMediaType(p)
          If hr = 0 Then
            If p.formatType = DirectShowLib.FormatType.VideoInfo Then
              VideoFormat = p
              pMediaDet1.get_StreamLength(Length)
            ElseIf p.formatType = DirectShowLib.FormatType.WaveEx Then
              pMediaDet1.get_StreamLength(Length)
              AudioFormat = p
            End If
          Else
            Return hr
          End If
        Next
        Return 0
      End If
    Else
      Return hr
    End If
    Finally
      ' The Finally block releases the MediaDet on every exit path, including the early returns
      ' and thrown exceptions.
      If System.Runtime.InteropServices.Marshal.IsComObject(pMediaDet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(pMediaDet)
    End Try
  End Function

  ''' <summary>
  ''' Holds one enumerated moniker together with its friendly name, its category and, when the
  ''' moniker binds as a DMO, its IMediaObject.
  ''' </summary>
  Public Class CompressorContainer
    Private wDisplayName As String
    Private pMoniker As System.Runtime.InteropServices.ComTypes.IMoniker
    Private wFilter As DirectShowLib.IBaseFilter
    Private wMediaObject As DirectShowLib.DMO.IMediaObject
    Private wFilterCategory As Guid
    ReadOnly Property DisplayName() As String
      Get
        Return wDisplayName
      End Get
    End Property
    ReadOnly Property CompressorCategory() As Guid
      Get
        Return wFilterCategory
      End Get
    End Property
    ReadOnly Property MediaObject() As DirectShowLib.DMO.IMediaObject
      Get
        Return wMediaObject
      End Get
    End Property
    Public Overrides Function ToString() As String
      Return DisplayName
    End Function
    ''' <summary>
    ''' Binds the filter on first access and caches it. If binding failed and returned Nothing, the
    ''' next access tries again.
    ''' </summary>
    ReadOnly Property Filter() As DirectShowLib.IBaseFilter
      Get
        If wFilter Is Nothing Then wFilter = GetFilter()
        Return wFilter
      End Get
    End Property
    Public Sub New(ByVal pMoniker As System.Runtime.InteropServices.ComTypes.IMoniker, ByVal MajorType As System.Guid)
      Me.pMoniker = pMoniker
      Dim o As Object
      Dim hr As Int32 'First Try with Property bag.

      ' The property bag gives the registry-stored FriendlyName without creating the filter
      ' itself. If the read fails, DisplayName stays Nothing.
      pMoniker.BindToStorage(Nothing, Nothing, New Guid(IID_IPropertyBag), o)
      Dim pboundpropbag As DirectShowLib.IPropertyBag = DirectCast(o, DirectShowLib.IPropertyBag)
      hr = pboundpropbag.Read("FriendlyName", o, Nothing)
      If hr = 0 Then wDisplayName = CStr(o)
      Try 'Probe for MediaObject.
        ' A moniker that cannot bind to IMediaObject throws, and MediaObject is then left as
        ' Nothing. A non-Nothing value therefore marks a DMO.
        pMoniker.BindToObject(Nothing, Nothing, New Guid(IID_IMediaObject), wMediaObject)
      Catch ex As Exception
        wMediaObject = Nothing
      End Try
      wFilterCategory = MajorType
    End Sub

    Private Function GetFilter() As DirectShowLib.IBaseFilter
      Dim wFilter As DirectShowLib.IBaseFilter
      Try
        ' Binding failures are swallowed, so callers get Nothing instead of an exception.
        pMoniker.BindToObject(Nothing, Nothing, New Guid(IID_IBaseFilter), wFilter)
      Catch ex As Exception
      End Try
      Return wFilter
    End Function
  End Class

End Class
