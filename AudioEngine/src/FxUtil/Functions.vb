' Shared helpers that map parameter values between their real range and 0..1, and mix sample
' buffers in place.
Namespace FxUtil
Public Class Functions

    Public Shared Function NormalizeValue(ByVal Value As Single, ByVal MinValue As Single, ByVal MaxValue As Single) As Single
        ' No clamping is done, and MinValue equal to MaxValue divides by zero. For example, 6 in
        ' -12..12 gives 18 / 24 = 0.75.
        Return (Value - MinValue) / (MaxValue - MinValue)
    End Function
    Public Shared Function DeNormalizeValue(ByVal Value As Single, ByVal MinValue As Single, ByVal MaxValue As Single) As Single
        Return (Value * (MaxValue - MinValue)) + MinValue
    End Function


    ''' <summary>
    ''' Adds Buffer1 × MulFactor into Buffer2 element by element; Buffer1 is unchanged.
    ''' </summary>
    Public Shared Sub SumBuffers(ByRef Buffer1() As Single, ByRef Buffer2() As Single, ByVal TotalSamples As Integer, Optional ByVal MulFactor As Single = 1.0F)
        Dim RSamplesMin1 As Integer = TotalSamples - 1

        For cont As Integer = 0 To RSamplesMin1
            Buffer2(cont) += Buffer1(cont) * MulFactor
        Next
    End Sub

    ''' <summary>
    ''' Scales Buffer2 first and then adds the scaled Buffer1, so factors such as 0.7 and 0.3 blend
    ''' the two buffers.
    ''' </summary>
    Public Shared Sub SumBuffers(ByRef Buffer1() As Single, ByRef Buffer2() As Single, ByVal TotalSamples As Integer, ByVal FactorBuffer1 As Single, ByVal FactorBuffer2 As Single)
        Dim RSamplesMin1 As Integer = TotalSamples - 1

        For cont As Integer = 0 To RSamplesMin1
            Buffer2(cont) *= FactorBuffer2
            Buffer2(cont) += Buffer1(cont) * FactorBuffer1
        Next
    End Sub
End Class
End Namespace
