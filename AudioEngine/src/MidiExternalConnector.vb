''' <summary>
''' Passes requests straight through to InputObj, the upstream stage, and forwards Init, Start and
''' Stop to it. When no input is set, it reports failure instead. After a Valid request it calls
''' FormatData and then takes the input's RawEvents list as its own.
''' </summary>
Public Class MidiExternalConnector
    Inherits MidiDataFlow_ParentClass

    Public InputObj As MidiDataFlow_ParentClass
    Private PrevStatusByte As Integer = 0

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        If InputObj IsNot Nothing Then
            ' Runs while holding this object's lock, then takes the input's own lock inside
            ' RequestData.
            Dim r As RequestDataResult = InputObj.RequestData(SampleNumber, RequestedSamples)
            If r = RequestDataResult.Valid Then
                FormatData()
                ' The same list object as the input's, so later changes on either side show in
                ' both.
                RawEvents = InputObj.RawEvents
                Return RequestDataResult.Valid
            Else
                Return r
            End If
        Else
            Return RequestDataResult.StartNotCalled
        End If


    End Function

    Private Sub FormatData()

    End Sub


    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer) As Boolean
        If InputObj Is Nothing Then Return False
        Return InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate)

    End Function

    Public Overrides Function Start() As Boolean
        ' Cleared at every start, even when no input is set.
        PrevStatusByte = 0
        If InputObj Is Nothing Then Return False
        Return InputObj.Start()
    End Function

    Public Overrides Function [Stop]() As Boolean
        If InputObj Is Nothing Then Return False
        Return InputObj.Stop()
    End Function

End Class
