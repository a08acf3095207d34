' Produces a triangle wave that runs from 1 down to 0 and back once every SamplesPerPeriod
' samples.
Namespace FxUtil


Public Class TriangleLFO
    Public SamplesPerPeriod As Integer = 1200

    Sub SetPeriodInHz(ByVal Hz As Double, ByVal SampleRate As Integer)
        SamplesPerPeriod = SampleRate / Hz
    End Sub

    Public Function LFOValue(ByVal CurSample As Long) As Double
        Dim WP As Long = (CurSample And &H3FFFFFFF)

        WP = WP Mod SamplesPerPeriod

        ' For example, with 1200 samples per period, position 300 gives |0.5 - 0.25| × 2 = 0.5.
        Return Math.Abs(0.5 - (WP / SamplesPerPeriod)) * 2
    End Function
End Class
End Namespace
