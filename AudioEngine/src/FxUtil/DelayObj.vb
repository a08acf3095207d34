' A stereo feedback delay built on two power-of-two ring buffers. UpdateParamsToEffectFormat turns
' the millisecond delays into sample offsets and a buffer size; Init calls it after setting the
' sample rate, and the delay setters only store values until then. Each process call stores input
' plus the previous feedback at a write index that counts down. It reads the sample written
' DelayAddPosition samples earlier and mixes it with the scaled dry input. With UseLFO the read
' point is swept by an absolute sine, and ProcessDataReplace is overridable for other LFO shapes.
Namespace FxUtil


Public Class DelayObj
#Region "Declarations"
    Protected DelayBufferL(0) As Single
    Protected DelayBufferR(0) As Single

    ''' <summary>
    ''' Delay lengths in samples, derived from the millisecond values; the read index is placed this
    ''' far ahead of the write index.
    ''' </summary>
    Protected DelayAddPosition_L As Integer
    Protected DelayAddPosition_R As Integer
    Protected FeedbackSample_L As Single
    Protected FeedbackSample_R As Single
    Protected wFeedbackFactor_L As Double
    Protected wFeedbackFactor_R As Double
    Protected DelayBufferWriteI As Integer
    ''' <summary>
    ''' Equals the buffers' upper bound 2^n - 1, so And IndexMask wraps any index, including -1,
    ''' back into range.
    ''' </summary>
    Protected IndexMask As Integer
    Protected wSampleRate As Integer = 44100
    Protected wDelayMS_L As Double
    Protected wDelayMS_R As Double
    Protected wDryMix_L As Double
    Protected wDryMix_R As Double
    'LFO
    Protected LFOSampleCounter As Integer
    ''' <summary>
    ''' Radians advanced per sample by the sine LFO in ProcessDataReplace.
    ''' </summary>
    Private LFOSample_MulFactor As Double
    Private wLFO_Frec As Double = 0.1
    Protected TriangleLFO As New TriangleLFO
    Public UseLFO As Boolean = False
    ''' <summary>
    ''' Fraction of each channel's delay the LFO can add; 0.1 means up to 10% longer.
    ''' </summary>
    Public LFO_DelayPercentage As Double = 0.1
    Public GlobalVolume As Double = 1


#End Region

#Region "Properties"
    Public Property LFO_Frec() As Double
        Get
            Return wLFO_Frec
        End Get
        Set(ByVal value As Double)
            wLFO_Frec = value
            Dim samplesPerPeriod As Double = wSampleRate / value
            ' Computes 2π·f/fs radians per sample. For example, 0.1 Hz at 44100 gives 441000
            ' samples per period and about 1.42e-5 rad. Because the sine is taken as absolute, the
            ' sweep repeats at twice this frequency.
            LFOSample_MulFactor = 360 / samplesPerPeriod * Math.PI / 180

            ' Keeps the triangle LFO's period in samples in step with the same frequency and rate.
            TriangleLFO.SetPeriodInHz(value, wSampleRate)
        End Set
    End Property
    Public Property SampleRate() As Integer
        Get
            Return wSampleRate
        End Get
        Set(ByVal value As Integer)
            wSampleRate = value
            ' Changing the rate rebuilds the offsets and buffers and restarts the write index.
            UpdateParamsToEffectFormat(True)
        End Set
    End Property
    Public Property DelayMS_L() As Double
        Get
            Return wDelayMS_L
        End Get
        Set(ByVal value As Double)
            ' The delay, mix and feedback setters only store values; offsets and buffer size
            ' change only when UpdateParamsToEffectFormat runs.
            wDelayMS_L = value
        End Set
    End Property
    Public Property DelayMS_R() As Double
        Get
            Return wDelayMS_R
        End Get
        Set(ByVal value As Double)
            wDelayMS_R = value
        End Set
    End Property
    Public Property DryMix_L() As Double
        Get
            Return wDryMix_L
        End Get
        Set(ByVal value As Double)
            wDryMix_L = value
        End Set
    End Property
    Public Property DryMix_R() As Double
        Get
            Return wDryMix_R
        End Get
        Set(ByVal value As Double)
            wDryMix_R = value
        End Set
    End Property
    Public Property FeedbackFactor_L() As Double
        Get
            Return wFeedbackFactor_L
        End Get
        Set(ByVal value As Double)
            wFeedbackFactor_L = value
        End Set
    End Property
    Public Property FeedbackFactor_R() As Double
        Get
            Return wFeedbackFactor_R
        End Get
        Set(ByVal value As Double)
            wFeedbackFactor_R = value
        End Set
    End Property
#End Region

    Sub New()
        ' Defaults are inverted feedback at half level, half dry level, and 20 ms / 22 ms delays
        ' for a slight stereo offset. The buffers stay one element long until Init.
        FeedbackFactor_L = -0.5
        FeedbackFactor_R = -0.5
        DryMix_L = 0.5
        DryMix_R = 0.5
        DelayMS_L = 20
        DelayMS_R = 22
    End Sub

    Public Sub UpdateParamsToEffectFormat(ByVal ResetReadIndexes As Boolean)
        ' For example, 20 ms at 44100 Hz gives 882 samples and 22 ms gives 970, with the Double
        ' result rounded into the Integer.
        DelayAddPosition_L = wDelayMS_L * wSampleRate / 1000
        DelayAddPosition_R = wDelayMS_R * wSampleRate / 1000

        Dim maxAdd As Integer
        maxAdd = IIf(DelayAddPosition_L > DelayAddPosition_R, DelayAddPosition_L, DelayAddPosition_R)
        Dim BufferLen As Integer

        ' The rounded log2 of the longest delay, plus one, sets the exponent. For 970, log2 ≈ 9.92
        ' + 1 rounds to 11, giving upper bound 2047 (2048 elements). Rounding to nearest keeps 2^n
        ' above about 1.4 times the longest delay, leaving room for the LFO offset.
        BufferLen = Math.Log(maxAdd, 2) + 1
        BufferLen = 2 ^ BufferLen - 1

        ' A size change reallocates, which zeroes the buffers, and forces the write index back to
        ' 0. An unchanged size just clears the old contents, so any call silences pending echoes.
        If BufferLen <> DelayBufferL.GetUpperBound(0) Then
            'Length changed re-create
            ReDim DelayBufferL(BufferLen)
            ReDim DelayBufferR(BufferLen)
            IndexMask = BufferLen
            ResetReadIndexes = True
        Else
            'clear existing buffers
            Array.Clear(DelayBufferL, 0, DelayBufferL.Count)
            Array.Clear(DelayBufferR, 0, DelayBufferL.Count)
        End If
        If ResetReadIndexes = True Then
            DelayBufferWriteI = 0
        End If
    End Sub

    Public Overridable Function ProcessDataReplace(ByRef Buffer() As Single, ByVal RequestedSamples As Integer) As Boolean
        Dim RSamplesMin1 As Integer = RequestedSamples - 1
        Dim DelayBufferReadI_L As Integer
        Dim DelayBufferReadI_R As Integer
        ' Example: with write index 0, delay 882 and mask 2047, the read index is 882. After one
        ' sample the write index is 2047 and the read index 881, still 882 apart.
        DelayBufferReadI_L = (DelayBufferWriteI + DelayAddPosition_L) And IndexMask
        DelayBufferReadI_R = (DelayBufferWriteI + DelayAddPosition_R) And IndexMask

        If UseLFO = True Then
            For cont As Integer = 0 To RSamplesMin1
                Dim I2 As Integer = cont + RequestedSamples

                DelayBufferL(DelayBufferWriteI) = Buffer(cont) + FeedbackSample_L
                DelayBufferR(DelayBufferWriteI) = Buffer(I2) + FeedbackSample_R

                DelayBufferWriteI = (DelayBufferWriteI - 1) And IndexMask
                ' The next sample's feedback is the current delayed sample times the factor, so a
                ' negative factor flips polarity on each repeat.
                FeedbackSample_L = DelayBufferL(DelayBufferReadI_L) * wFeedbackFactor_L
                FeedbackSample_R = DelayBufferR(DelayBufferReadI_R) * wFeedbackFactor_R

                Dim LFOPhase As Double
                ' Phase stays in 0..1, so the read point moves between the plain delay and
                ' LFO_DelayPercentage of it further back.
                LFOPhase = Math.Abs(Math.Sin(LFOSampleCounter * LFOSample_MulFactor))
                Dim DelayI_L As Integer
                ' For example, 882 × 0.1 × 1 adds 88 samples, about 2 ms more delay at 44100 Hz.
                DelayI_L = DelayBufferReadI_L + DelayAddPosition_L * LFO_DelayPercentage * LFOPhase
                DelayI_L = DelayI_L And IndexMask
                Dim DelayI_R As Integer
                DelayI_R = DelayBufferReadI_R + DelayAddPosition_R * LFO_DelayPercentage * LFOPhase
                DelayI_R = DelayI_R And IndexMask
                ' Output is the delayed sample plus the dry input scaled by DryMix, all times
                ' GlobalVolume. The delayed signal has no separate wet level.
                Buffer(cont) = (DelayBufferL(DelayI_L) + Buffer(cont) * wDryMix_L) * GlobalVolume
                Buffer(I2) = (DelayBufferR(DelayI_R) + Buffer(I2) * wDryMix_R) * GlobalVolume

                DelayBufferReadI_L = (DelayBufferReadI_L - 1) And IndexMask
                DelayBufferReadI_R = (DelayBufferReadI_R - 1) And IndexMask

                ' Masking to 30 bits keeps the counter non-negative and clear of Integer overflow.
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

    ''' <summary>
    ''' Matches the non-LFO path of ProcessDataReplace but adds into outBuffer instead of
    ''' overwriting it. outBuffer must therefore already hold silence or a mix, and inBuffer is left
    ''' unchanged.
    ''' </summary>
    Public Overridable Function ProcessData(ByRef inBuffer() As Single, ByRef outBuffer As Single(), ByVal RequestedSamples As Integer) As Boolean
        Dim RSamplesMin1 As Integer = RequestedSamples - 1
        Dim DelayBufferReadI_L As Integer
        Dim DelayBufferReadI_R As Integer
        DelayBufferReadI_L = (DelayBufferWriteI + DelayAddPosition_L) And IndexMask
        DelayBufferReadI_R = (DelayBufferWriteI + DelayAddPosition_R) And IndexMask

        For cont As Integer = 0 To RSamplesMin1
            Dim I2 As Integer = cont + RequestedSamples

            DelayBufferL(DelayBufferWriteI) = inBuffer(cont) + FeedbackSample_L
            DelayBufferR(DelayBufferWriteI) = inBuffer(I2) + FeedbackSample_R

            DelayBufferWriteI = (DelayBufferWriteI - 1) And IndexMask

            FeedbackSample_L = DelayBufferL(DelayBufferReadI_L) * wFeedbackFactor_L
            outBuffer(cont) += (DelayBufferL(DelayBufferReadI_L) + inBuffer(cont) * wDryMix_L) * GlobalVolume

            FeedbackSample_R = DelayBufferR(DelayBufferReadI_R) * wFeedbackFactor_R
            outBuffer(I2) += (DelayBufferR(DelayBufferReadI_R) + inBuffer(I2) * wDryMix_R) * GlobalVolume

            DelayBufferReadI_L = (DelayBufferReadI_L - 1) And IndexMask
            DelayBufferReadI_R = (DelayBufferReadI_R - 1) And IndexMask
        Next cont
    End Function


    ''' <summary>
    ''' Order matters: the rate is set first, LFO_Frec is then re-applied so its factors use the new
    ''' rate, and the buffers are sized last.
    ''' </summary>
    Public Function Init(ByVal EngineSampleRate As Integer) As Boolean
        wSampleRate = EngineSampleRate
        LFO_Frec = wLFO_Frec
        UpdateParamsToEffectFormat(True)
        Return True
    End Function

    Public Function Start() As Boolean
        ' Clears the feedback and LFO position but keeps the buffer contents; only
        ' UpdateParamsToEffectFormat clears those.
        FeedbackSample_L = 0
        FeedbackSample_R = 0
        LFOSampleCounter = 0
        Return True
    End Function

    Public Function [Stop]() As Boolean
        Return True
    End Function

    Public Function Free() As Boolean
        DelayBufferL = Nothing
        DelayBufferR = Nothing
        Return Nothing
    End Function
End Class
End Namespace
