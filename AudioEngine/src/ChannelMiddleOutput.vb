Option Strict On
Public Class ChannelMiddleOutput
    Inherits DataFlow_ParentClass


#Region " Fields "

    Public Owner As AudioChannel
    Public LoopCopyBuffer() As Single 'Doesnt need to be public realy

#End Region

#Region " enforced methods "
    
    ''' <summary>
    ''' Takes Owner's lock while this object's lock is held. This object's Buffer is not filled by
    ''' this call.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        'Simply return the request to our Master parent Audio_DataFlow Object
        Return Owner.RequestData(SampleNumber, RequestedSamples)
    End Function
    
    Public Overrides Function Init(StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        'Allocate a new smaller buffer
        ReDim Buffer((BufferSize_Samples * TotalChannels))

        Return False
    End Function

    Public Overrides Function [Stop]() As Boolean
        Return False
    End Function

#End Region


    Public Sub New(wOwner As AudioChannel)
        'Just setup the most needed infos. Init Function will setup the right information and collect valid data
        Owner = wOwner
        ' DataInfo is a structure, so this copies the owner's values once. Later changes to
        ' Owner.DataInfo are not seen here.
        DataInfo = Owner.DataInfo
        TotalChannels = 2
    End Sub

End Class
