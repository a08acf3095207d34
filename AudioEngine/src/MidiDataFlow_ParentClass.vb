''' <summary>
''' Base for stages in a MIDI data flow that produce raw MIDI events on request for a range of
''' samples. Subclasses supply Init and RequestData_Internal, and callers go through RequestData,
''' which holds the per-instance lock so that requests to one object never overlap. Start, Stop and
''' Free return True unless overridden.
''' </summary>
Public MustInherit Class MidiDataFlow_ParentClass


    ''' <summary>
    ''' Negative values mean failure; Valid means the request succeeded.
    ''' </summary>
    Public Enum RequestDataResult
        DataNotAvailable = -100
        StartNotCalled = -1
        [False] = 0
        Valid = 1
    End Enum

    Protected g As Boolean
    Public LastRequestedSample As Long = -1
    Public RawEvents As List(Of RawMidiEvent)
    Public ErrorString As String
    Public DispatchSpecialEvent As MidiEvent.MidiChannel_SpecialEvent
    Public ObjectID As Long

    Protected SyncLockOBJ As New Object

#Region "MUST OVERRIDE"
    Public MustOverride Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer) As Boolean
    Protected MustOverride Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult

#End Region

#Region "Dont Need To Override"

    Public Overridable Function Start() As Boolean
        Return True
    End Function

    Public Overridable Function [Stop]() As Boolean
        Return True
    End Function


    Public Overridable Function Free() As Boolean
        Return True
    End Function

    Public Function RequestData(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        SyncLock SyncLockOBJ
            Return RequestData_Internal(SampleNumber, RequestedSamples)
        End SyncLock
    End Function

#End Region
End Class
