' Reads a text list of video files and their descriptions, then looks up a description by file
' name. LoadInfo fills VideoFiles: each line ending in ".avi" starts a new entry, and the nonblank
' lines after it become that entry's description. GetDescription then searches the list.
Imports System.IO

Public Class VideoInfoClass
    Public Class VideoFile
        Public FileName As String
        Public Description As String
        Public Sub New()

        End Sub

        Public Sub New(ByVal FileName As String)
            Me.FileName = FileName
        End Sub
    End Class
    Public VideoFiles As New List(Of VideoFile)

    Public Function GetDescription(ByVal filename As String)
        For Each videoFile As VideoFile In VideoFiles
            ' File names match case-insensitively and the first match wins; no match yields an
            ' empty string.
            If StrComp(videoFile.FileName, filename, CompareMethod.Text) = 0 Then
                Return videoFile.Description
            End If
        Next
        Return ""
    End Function

    Public Function LoadInfo(ByVal filePath As String)
        If Not File.Exists(filePath) Then Return False
        Dim Lines As String() = File.ReadAllLines(filePath)
        For Each line As String In Lines
            line = Trim(line)
            If LCase(Right(line, 4)) = ".avi" Then
                VideoFiles.Add(New VideoFile(line))
            ElseIf line <> "" Then
                ' Text that comes before the first ".avi" line has no entry to attach to, so it is
                ' dropped.
                If VideoFiles.Count > 0 Then
                    With VideoFiles.Last
                        ' Each line is followed by a newline, so a description ends with one.
                        .Description = .Description + line + vbNewLine
                    End With
                End If
            End If
        Next
        Return True
    End Function

End Class
