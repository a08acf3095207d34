Option Compare Text
Public Class MRUList
    Public Files As New List(Of String)
    Public MaxFiles As Integer = 10

    Public Sub LoadSettings(ByVal FilePath As String)
        Dim Lines() As String
        Try
            Lines = IO.File.ReadAllLines(FilePath)
        Catch ex As Exception
            ' A missing or unreadable file leaves the list as it was.
            Exit Sub
        End Try
        ' Appends to any existing entries without removing duplicates or trimming to MaxFiles.
        Files.AddRange(Lines)
    End Sub
    Public Sub SaveSettings(ByVal FilePath As String)
        Try
            IO.File.WriteAllLines(FilePath, Files.ToArray)
        Catch ex As Exception
            Exit Sub
        End Try

    End Sub
    Public Sub AddFileToMRU(ByVal FilePath As String)
lbl_SearchFileListAgain:
        For wCounter As Integer = 0 To Files.Count - 1
            ' Option Compare Text makes this match case-insensitive.
            If Files(wCounter) = FilePath Then
                Files.RemoveAt(wCounter)
                ' Restarts the scan because RemoveAt shifts later items and the For bound was
                ' fixed at entry.
                GoTo lbl_SearchFileListAgain
            End If
        Next wCounter
        Files.Insert(0, FilePath)
        If Files.Count > MaxFiles Then
            Files.RemoveAt(Files.Count - 1)
        End If
    End Sub
End Class
