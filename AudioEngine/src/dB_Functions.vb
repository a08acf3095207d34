Public Class dB_Functions
    Public Const MaxAttenuation_dB As Double = 200
    Public Const NoAttenuationFactor As Double = 1.4158973333275733 '******************DO NOT REMOVE************ Remove or modify this contant will effect also the Authoring DLL which use Solo/Mute info.

    '********************************************************************************************
    'CONVERSIONS
    '********************************************************************************************
    Public Overloads Shared Function Get_Factor_from_dB(ByVal dB As Double) As Double
        ' 6 dB per doubling: -6 dB gives 0.5 and 0 dB gives 1. Get_Value_from_dB differs
        ' slightly, giving about 0.501 for -6 dB.
        Return 2 ^ (dB / 6)
    End Function
    Public Overloads Shared Function Get_Value_from_dB(ByVal dB As Double) As Double
        Return 10 ^ (dB / 20)
    End Function
    ''' <summary>
    ''' Produces attenuation in dB, where positive means quieter. Pan runs from -1 to 1; exactly
    ''' 0 gives 0 for both sides.
    ''' </summary>
    Public Overloads Shared Sub Get_dBAttenuation_From_Pan(ByVal Pan As Double, ByRef LeftAttenuation_dB As Double, ByRef RightAttenuation_dB As Double)


        If Pan <= -1 Then
            LeftAttenuation_dB = -3
            RightAttenuation_dB = MaxAttenuation_dB
            Exit Sub
        ElseIf Pan >= 1 Then
            LeftAttenuation_dB = MaxAttenuation_dB
            RightAttenuation_dB = -3
            Exit Sub
        End If


        If Pan = 0 Then
            LeftAttenuation_dB = 0
            RightAttenuation_dB = 0
            Exit Sub
        End If


        ' Square-root law on Pan shifted to 0..2. Example: Pan 0.5 becomes 1.5, giving left
        ' 6.021 and right 1.249 before the -3 dB offset, and 3.021 and -1.751 after it.
        Pan += 1

        'THIS COMPLY WITH RULES
        LeftAttenuation_dB = -(20 * Math.Log10(Math.Sqrt(((2 - Pan) / 2))))
        RightAttenuation_dB = -(20 * Math.Log10(Math.Sqrt(Pan / 2)))

        'LINEAR PAN RULE: Reduce -3db the attenuation so to average the L/R signals
        LeftAttenuation_dB = LeftAttenuation_dB - 3
        RightAttenuation_dB = RightAttenuation_dB - 3

        'ROUND DB VALULES
        LeftAttenuation_dB = Math.Round(LeftAttenuation_dB, 3)
        ' A Pan just off 0 gives about 0.010 dB on both sides, close to the 0 returned at
        ' exactly 0.
        RightAttenuation_dB = Math.Round(RightAttenuation_dB, 3)

    End Sub
    Public Overloads Shared Function Get_dB_from_Factor(ByVal Factor As Double) As Double
        ' Factor 0 returns -MaxAttenuation_dB instead of taking the logarithm of zero.
        If Factor = 0 Then
            Return -MaxAttenuation_dB
        Else
            Return Math.Log(Factor, 2) * 6
        End If
    End Function

    Public Overloads Shared Function Get_dB_from_Value(ByVal Value As Double) As Double
        ' Zero maps to -120; the sign of Value is ignored.
        If Value = 0 Then
            Return -120
        Else
            Return 20 * Math.Log10(Math.Abs(Value))
        End If
    End Function

End Class
