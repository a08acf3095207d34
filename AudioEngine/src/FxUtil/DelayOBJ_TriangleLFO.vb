' Runs the stereo feedback delay with its read point swept by a triangle wave from the inherited
' TriangleLFO, instead of the absolute sine of the base class. Only ProcessDataReplace is
' overridden. Buffers, offsets, feedback and mix come from the inherited fields and must first be
' prepared by the base Init. The branch without the LFO behaves the same as the base one.
Namespace FxUtil

Public Class DelayOBJ_TriangleLFO
    Inherits AudioEngine.FxUtil.DelayObj

    Public Overrides Function ProcessDataReplace(ByRef Buffer() As Single, ByVal RequestedSamples As Integer) As Boolean
        Dim RSamplesMin1 As Integer = RequestedSamples - 1
        Dim DelayBufferReadI_L As Integer
        Dim DelayBufferReadI_R As Integer
        ' Read indexes start DelayAddPosition ahead of the write index. Because all indexes count
        ' down together, each read returns the sample written that many samples earlier.
        DelayBufferReadI_L = (DelayBufferWriteI + DelayAddPosition_L) And IndexMask
        DelayBufferReadI_R = (DelayBufferWriteI + DelayAddPosition_R) And IndexMask

        If UseLFO = True Then
            For cont As Integer = 0 To RSamplesMin1
                Dim I2 As Integer = cont + RequestedSamples

                ' The feedback computed on the previous sample is added before storing, so echoes
                ' recirculate.
                DelayBufferL(DelayBufferWriteI) = Buffer(cont) + FeedbackSample_L
                DelayBufferR(DelayBufferWriteI) = Buffer(I2) + FeedbackSample_R

                DelayBufferWriteI = (DelayBufferWriteI - 1) And IndexMask
                FeedbackSample_L = DelayBufferL(DelayBufferReadI_L) * wFeedbackFactor_L
                FeedbackSample_R = DelayBufferR(DelayBufferReadI_R) * wFeedbackFactor_R

                Dim LFOPhase As Double
                ' The triangle value falls linearly from 1 to 0 at mid-period and rises back. Its
                ' period comes from the LFO_Frec setter through SetPeriodInHz.
                LFOPhase = TriangleLFO.LFOValue(LFOSampleCounter)
                Dim DelayI_L As Integer
                ' Moving the index up reaches older samples. For example, 970 × 0.1 × 0.5 adds
                ' about 48 samples; the Double sum is rounded when stored in the Integer.
                DelayI_L = DelayBufferReadI_L + DelayAddPosition_L * LFO_DelayPercentage * LFOPhase
                DelayI_L = DelayI_L And IndexMask
                Dim DelayI_R As Integer
                DelayI_R = DelayBufferReadI_R + DelayAddPosition_R * LFO_DelayPercentage * LFOPhase
                DelayI_R = DelayI_R And IndexMask
                Buffer(cont) = (DelayBufferL(DelayI_L) + Buffer(cont) * wDryMix_L) * GlobalVolume
                Buffer(I2) = (DelayBufferR(DelayI_R) + Buffer(I2) * wDryMix_R) * GlobalVolume

                DelayBufferReadI_L = (DelayBufferReadI_L - 1) And IndexMask
                DelayBufferReadI_R = (DelayBufferReadI_R - 1) And IndexMask

                ' Masking keeps the counter non-negative and below Integer overflow. LFOValue
                ' applies the same mask again.
                LFOSampleCounter = (LFOSampleCounter + 1) And &H3FFFFFFF
            Next cont
        Else
            For cont As Integer = 0 To RSamplesMin1
                Dim I2 As Integer = cont + RequestedSamples
                DelayBufferL(DelayBufferWriteI) = Buffer(cont) + FeedbackSample_L
                DelayBufferR(DelayBufferWriteI) = Buffer(I2) + FeedbackSample_R

                DelayBufferWriteI = (DelayBufferWriteI - 1) And IndexMask

                FeedbackSample_L = DelayBufferL(DelayBufferReadI_L) * wFeedbackFactor_L

                Buffer(cont) = (DelayBufferL(DelayBufferReadI_L) + Buffer(cont) * wDryMix_L) * GlobalVolume
                FeedbackSample_R = DelayBufferR(DelayBufferReadI_R) * wFeedbackFactor_R

                Buffer(I2) = (DelayBufferR(DelayBufferReadI_R) + Buffer(I2) * wDryMix_R) * GlobalVolume

                DelayBufferReadI_L = (DelayBufferReadI_L - 1) And IndexMask
                DelayBufferReadI_R = (DelayBufferReadI_R - 1) And IndexMask
            Next cont
        End If

    End Function


End Class
End Namespace
