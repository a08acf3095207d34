Option Strict On

Public Class SinWaveGenerator
    Inherits DataFlow_ParentClass

    Private wSampleRate As Integer
    Public WaveFreq As Double = 1000

    ''' <summary>
    ''' Only for debugging reasons. Fast access writing to a buffer holding a sin wave in the buffer
    ''' for getting output data.
    ''' </summary>
    ''' <param name="SampleNumber"></param>
    ''' <param name="RequestedSamples"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        ' At 48000 Hz and 1000 Hz this gives 48 samples per cycle and 7.5 degrees per sample.
        Dim wSamplesPerCycle As Double = wSampleRate / WaveFreq
        Dim wDegree As Double = 360 / wSamplesPerCycle
        Dim Pos As Double

        For x As Integer = 0 To RequestedSamples - 1
            ' Adding SampleNumber keeps the phase continuous across calls. The Mod keeps the sine
            ' argument within one cycle.
            Pos = (x + SampleNumber) Mod wSamplesPerCycle
            Buffer(x) = CSng(Math.Sin(Pos * wDegree * Math.PI / 180.0))
        Next

        'Copy this data to the second part too because this is waste anyways by being a SinWaveGen to be an Jack Input client
        If TotalChannels = 2 Then
            ' Fills the second channel block, which starts at RequestedSamples in this separate
            ' layout. RequestedSamples must not exceed the BufferSize_Samples given to Init.
            Array.Copy(Buffer, 0, Buffer, RequestedSamples, RequestedSamples)
        End If

        Return RequestDataResult.Valid
    End Function

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wSampleRate = EngineSampleRate
        ' Init must run before RequestData. Until then Buffer is Nothing and wSampleRate is 0. The
        ' tone uses EngineSampleRate, not the constructor's SampleRate.
        ReDim Buffer((BufferSize_Samples * TotalChannels))
        Return True
    End Function


    ''' <summary>
    ''' SampleRate only fills DataInfo.
    ''' </summary>
    Public Sub New(ByVal SampleRate As Integer)
        ObjectID = AE.IDCounter

        DataInfo.BitsPerSamples = 32
        DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        DataInfo.SampleRate = SampleRate
        TotalChannels = 2

    End Sub

    Public Sub New(ByVal SampleRate As Integer, ByVal WaveFreq As Double)
        Me.New(SampleRate)
        Me.WaveFreq = WaveFreq
    End Sub

End Class
