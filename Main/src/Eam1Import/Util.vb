' Blanks out an "<?xml ... ?>" header in place with spaces, so the string keeps its length and
' later positions do not shift.
Namespace Eam1Import

Friend Module Util

    Public Sub RemoveXMLHeader(ByRef wString As String)
        Dim HeaderEnd As Integer
        Dim HeaderStart As Integer = InStr(wString, "<?xml")
        If HeaderStart > 0 Then
            HeaderEnd = InStr(HeaderStart, wString, "?>")
            If HeaderEnd > 0 Then
                Mid(wString, HeaderStart) = Space(HeaderEnd - HeaderStart + 2)
            End If
        End If
    End Sub

End Module

End Namespace
