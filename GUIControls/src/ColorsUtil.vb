''' <summary>
''' Derives colors by blending two with a weight or by offsetting one color's channels, passing each
''' channel through UtilFunctions.FixBound with bounds 0 and 255.
''' </summary>
Module ColorsUtil

    Public Function MergeColors(ByVal color1 As Color, ByVal color2 As Color, ByVal Factor As Double) As Color
        ' Factor is bounded to 0 through 1 first, so invFactor also lies in that range and the two
        ' weights sum to 1.
        Factor = UtilFunctions.FixBound(Factor, 0, 1)
        Dim invFactor As Double = 1 - Factor
        ' Alpha is always 255, dropping either input's transparency. Factor weights color1: 0.25
        ' with reds 200 and 0 gives 50.
        Return Color.FromArgb(255, UtilFunctions.FixBound(CInt(color1.R * Factor + color2.R * invFactor), 0, 255), _
                    UtilFunctions.FixBound(CInt(color1.G * Factor + color2.G * invFactor), 0, 255), _
                    UtilFunctions.FixBound(CInt(color1.B * Factor + color2.B * invFactor), 0, 255))
    End Function

    Public Function AddRGB(ByVal color As Color, ByVal addR As Integer, ByVal addG As Integer, ByVal addB As Integer) As Color
        ' Offsets may be negative; R 250 plus addR 10 gives 260, which is handed to FixBound with
        ' upper bound 255.
        Dim R As Integer = UtilFunctions.FixBound(color.R + addR, 0, 255)
        Dim G As Integer = UtilFunctions.FixBound(color.G + addG, 0, 255)
        Dim B As Integer = UtilFunctions.FixBound(color.B + addB, 0, 255)
        ' Keeps the input's alpha, unlike MergeColors.
        Return Color.FromArgb(color.A, R, G, B)
    End Function

End Module
