''' <summary>
''' Holds a sample rate and stereo flag for a filter whose ProcessReplaceData is meant to be
''' overridden; here it leaves the buffer as it is. Init stores the rate, and Start throws while the
''' rate is still 0, so Init must come first.
''' </summary>
Public Class FreqFilter
    Public Stereo As Boolean
    Public SampleRate As Integer

    Public Overridable Function ProcessReplaceData(ByRef Buffer() As Single, ByVal RequestedSamples As Integer) As Boolean

        For cont = 0 To 0

        Next cont
    End Function

    Public Function Init(ByVal EngineSampleRate As Integer) As Boolean
        SampleRate = EngineSampleRate
        Return True
    End Function

    Public Function Start() As Boolean
        If SampleRate = 0 Then
            Throw New Exception("Sample Rate not set")
        End If
        Return True
    End Function



    Public Function [Stop]() As Boolean
        Return True
    End Function

    Public Function Free() As Boolean
        Return Nothing
    End Function
End Class
