' Tests a point against a rectangle inclusively, accepting x up to Right + 1 and y up to Bottom +
' 1.
Imports System.Drawing

Public Module ExtensionMethods

    Public Function Contains2(ByVal rect As Rectangle, ByVal x As System.Int32, ByVal y As System.Int32) As Boolean
        If (x >= rect.X And x <= rect.Right + 1) AndAlso (y >= rect.Y And y <= rect.Bottom + 1) Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
