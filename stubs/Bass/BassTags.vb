' Stand-in for tags.dll, the tag-reading add-on of the BASS library, which Main's TagReaderClass calls.
' TAGS_Read evaluates its format string over the text items of a WAV file's LIST/INFO chunk (the only
' files the bass.dll stand-in opens): %TITL, %ARTI, %ALBM, %GNRE, %YEAR, %CMNT, %TRCK, %COMP and %COPY,
' and %IFV1(x,a), which gives a when x is not empty. The answer is an ANSI string that stays valid until
' the next call, as the library's own buffer does.
Imports System.Runtime.InteropServices

Namespace AudioEngine.Bass

    Public Module BassTags

        Private ReadOnly InfoIDs As New Dictionary(Of String, String) From {
            {"TITL", "INAM"}, {"ARTI", "IART"}, {"ALBM", "IPRD"}, {"GNRE", "IGNR"}, {"YEAR", "ICRD"},
            {"CMNT", "ICMT"}, {"TRCK", "ITRK"}, {"COMP", "IMUS"}, {"COPY", "ICOP"}}
        Private LastResult As IntPtr = IntPtr.Zero

        Public Function TAGS_Read(ByVal handle As Integer, ByVal fmt As String) As IntPtr
            Dim ch As FileChannel = TryCast(BassModule.GetChannel(handle), FileChannel)
            If ch Is Nothing Then Return IntPtr.Zero
            Dim tags As Dictionary(Of String, String) = ch.InfoTags()
            Dim pos As Integer = 0
            Dim text As String = Evaluate(fmt, pos, tags, ChrW(0))
            SyncLock InfoIDs
                If LastResult <> IntPtr.Zero Then Marshal.FreeHGlobal(LastResult)
                LastResult = Marshal.StringToHGlobalAnsi(text)
                Return LastResult
            End SyncLock
        End Function

        ''' <summary>Evaluates fmt from pos up to the stop character (or its end).</summary>
        Private Function Evaluate(ByVal fmt As String, ByRef pos As Integer, ByVal tags As Dictionary(Of String, String), ByVal stopChar As Char) As String
            Dim result As New Text.StringBuilder
            While pos < fmt.Length AndAlso fmt(pos) <> stopChar
                If fmt(pos) = "%"c AndAlso fmt.Length >= pos + 5 Then
                    Dim name As String = fmt.Substring(pos + 1, 4)
                    If name = "IFV1" AndAlso fmt.Length > pos + 5 AndAlso fmt(pos + 5) = "("c Then
                        pos += 6
                        Dim test As String = Evaluate(fmt, pos, tags, ","c)
                        pos += 1
                        Dim value As String = Evaluate(fmt, pos, tags, ")"c)
                        pos += 1
                        If test <> "" Then result.Append(value)
                        Continue While
                    End If
                    Dim id As String = Nothing, tag As String = Nothing
                    If InfoIDs.TryGetValue(name, id) Then
                        If tags.TryGetValue(id, tag) Then result.Append(tag)
                        pos += 5
                        Continue While
                    End If
                End If
                result.Append(fmt(pos))
                pos += 1
            End While
            Return result.ToString()
        End Function

    End Module

End Namespace
