''' <summary>
''' Holds one pending request: its kind, a payload object and sample fields. SetTask stores these
''' and marks the request running, returning False without change while one is still running, and
''' EndTask clears the flag so the next SetTask succeeds. Each new instance takes the shared
''' counter's value as ThreadID, then increments it.
''' </summary>
Public Class ThreadStatus

    Public Shared ThreadID_Counter As Integer

    Public Enum TaskEnum
        Request_MidiData
        Request_InputAudioData
    End Enum
    Public Task As TaskEnum
    Public wObj As Object
    Dim [lock] As New Object
    Public EndThread As Boolean = False

    Private wIsRunningTask As Boolean = False

    Public ReadOnly ThreadID As Integer

    Sub EndTask()
        wIsRunningTask = False
    End Sub

    Public ReadOnly Property IsRunningTask As Boolean
        Get
            Return wIsRunningTask
        End Get
    End Property


    Public Function SetTask(ByVal newTask As TaskEnum, ByVal wObj As Object) As Boolean
        If wIsRunningTask Then
            Return False
        End If

        Me.wObj = wObj
        Task = newTask
        wIsRunningTask = True
        Return True
    End Function

    Public Task_SampleN As Integer
    Public Task_RequestedSamples As Integer

    Public Sub New()

        wIsRunningTask = False
        ThreadID = ThreadID_Counter
        ThreadID_Counter += 1
    End Sub

End Class
