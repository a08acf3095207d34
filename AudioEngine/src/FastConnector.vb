''' <summary>
''' Mixes one chosen channel from each of several upstream data-flow objects into a single float
''' buffer by summing their samples. Sources are registered as (object, channel index) pairs held in
''' two parallel lists. RequestData_Internal asks each source in list order, copies the first valid
''' block and adds every later valid block. Init must run before any request: it records the channel
''' stride, checks that each source's format matches and sizes Buffer. Start, Stop and Free pass
''' straight through to every source.
''' </summary>
Public Class FastConnector
	Inherits DataFlow_ParentClass

	''' <summary>
	''' InputObjs and InputChannels are parallel lists: index i in both describes one source.
	''' PlugChannel, RemoveChannel and the second constructor always add or remove from both.
	''' </summary>
	Public InputObjs As New System.Collections.Generic.List(Of DataFlow_ParentClass)
	Public InputChannels As New List(Of Integer)
    ''' <summary>
    ''' Per-channel sample count set by Init. It is the stride to a channel's block in a source's
    ''' separate-layout buffer, so channel 2 with 256 samples starts at offset 512.
    ''' </summary>
    Private wBufferSize As Integer

	Public OutputDeviceID As Int64

	''' <summary>
	''' A pair is skipped only when both ObjectID and channel match. The same object can therefore
	''' be plugged once per channel and summed several times.
	''' </summary>
	Public Sub PlugChannel(ByVal Chn As DataFlow_ParentClass, ByVal InputChannel As Integer)
		For i As Integer = 0 To InputObjs.Count - 1
			Dim Input As DataFlow_ParentClass = InputObjs(i)
			If Input.ObjectID = Chn.ObjectID AndAlso InputChannels(i) = InputChannel Then
				Exit Sub
			End If
		Next
		InputObjs.Add(Chn)
		InputChannels.Add(InputChannel)
	End Sub
	''' <summary>
	''' Removes the first entry holding this exact instance, whatever its channel. Any further
	''' entries for the same object remain. Returns False when none match.
	''' </summary>
	Public Function RemoveChannel(ByVal Chn As DataFlow_ParentClass) As Boolean
		For i As Integer = 0 To InputObjs.Count - 1
			If InputObjs(i) Is Chn Then
				InputObjs.RemoveAt(i)
				InputChannels.RemoveAt(i)
				Return True
			End If
		Next
		Return False
	End Function

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Int64, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult

        Dim ValidDataFound As Boolean = False
        Dim RequestResult As DataFlow_ParentClass.RequestDataResult = Nothing

        ' With wBufferSize 512 and InputChannels(i) = 1, samples are read from index 512 onward.
        ' The first valid source overwrites Buffer(0 To RequestedSamples-1), and later ones add
        ' into it.
        For i As Integer = 0 To InputObjs.Count - 1
            Dim PChn As DataFlow_ParentClass = InputObjs(i)
            RequestResult = PChn.RequestData(SampleNumber, RequestedSamples)

            If RequestResult = DataFlow_ParentClass.RequestDataResult.Valid Then

                If ValidDataFound = False Then
                    Array.Copy(PChn.Buffer, wBufferSize * InputChannels(i), Buffer, 0, RequestedSamples)
                    ValidDataFound = True
                Else
                    Dim index As Integer = wBufferSize * InputChannels(i)
                    For p As Integer = 0 To RequestedSamples - 1
                        Buffer(p) += PChn.Buffer(p + index)
                    Next
                End If
            End If
        Next

        LastRequestedSample = SampleNumber

        ' If no source was valid, Buffer keeps its old contents and the last source's result is
        ' returned. With no sources at all, the enum's default value is returned.
        If ValidDataFound Then
            Return DataFlow_ParentClass.RequestDataResult.Valid
        Else
            Return RequestResult
        End If

    End Function

    ''' <summary>
    ''' Sources are initialised only when InitializeInputs or InitNextChildObj is set. The format
    ''' check runs for every source either way and compares data mode, sample data mode and sample
    ''' rate, but not bit depth. A mismatch throws even if that source's Init failed. A failed Init
    ''' copies its ErrorString and returns at once, so the remaining sources are not visited.
    ''' </summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        If (InputObjs.Count > 0) Then
            For Each PChn As DataFlow_ParentClass In InputObjs
                Dim bInit As Boolean
                If (Me.InitializeInputs Or InitNextChildObj) Then
                    bInit = PChn.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj)
                Else
                    bInit = True
                End If
                With PChn
                    If .DataInfo.DataMode <> DataInfo.DataMode OrElse _
                        .DataInfo.SampleDataMode <> DataInfo.SampleDataMode OrElse _
                        .DataInfo.SampleRate <> DataInfo.SampleRate Then
                        Throw New System.Exception("InternalConnector::Init" & vbCrLf & _
                        "InternalConnector used to link channels with" & _
                        "different data format" & vbCrLf & _
                        "ID: " & PChn.ObjectID)
                    End If
                End With
                If bInit = False Then
                    Me.ErrorString = PChn.ErrorString
                    Return bInit
                End If
            Next
            ' TotalChannels is 1 from the constructor, so Buffer holds exactly one block of
            ' BufferSize_Samples floats.
            ReDim Buffer(BufferSize_Samples * TotalChannels - 1)

            Return True
        Else
            ' Init without any source throws rather than returning False.
            Throw New System.Exception("InternalConnector::Init - Set InputOBJ")
        End If
    End Function

    Public Overrides Function Start() As Boolean
        Dim C As DataFlow_ParentClass
        For Each C In InputObjs
            C.Start()
        Next
        ' Sources are started first, then LastRequestedSample is reset to -1. RequestData_Internal
        ' sets it to each SampleNumber it serves.
        LastRequestedSample = -1

        Return True
    End Function
    Public Overrides Function [Stop]() As Boolean
        Dim C As DataFlow_ParentClass
        For Each C In InputObjs
            C.Stop()
        Next
        Return True
    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        Dim C As DataFlow_ParentClass
        For Each C In InputObjs
            C.Free(TemporaryRelease)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Defaults to mono, 32-bit float samples in separate layout at the given rate. Sources must
    ''' match this format to pass Init.
    ''' </summary>
    Public Sub New(ByVal SampleRate As Integer)
        wIsConnector = True
        ObjectID = AE.IDCounter
        Me.DataInfo.BitsPerSamples = 32
        Me.DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        Me.DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        Me.DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        Me.DataInfo.SampleRate = SampleRate
        Me.TotalChannels = 1
    End Sub
    ''' <summary>
    ''' Plugs InputObj at channel 0 without the duplicate check that PlugChannel applies.
    ''' </summary>
    Public Sub New(ByVal SampleRate As Integer, ByVal InputObj As DataFlow_ParentClass)
        Me.New(SampleRate)
        InputObjs.Add(InputObj)
        InputChannels.Add(0)
    End Sub
End Class
