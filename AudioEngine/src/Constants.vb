''' <summary>
''' Holds a single constant giving the byte size of a Double, eight.
''' </summary>
Module Constants
    Public Const DoubleSize As Integer = 8
End Module
