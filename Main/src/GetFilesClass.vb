' Collects, into FilesResult, the files that match a wildcard pattern in a directory and in all
' its subdirectories at any depth.
Imports System.Collections.Generic

Public Class GetFilesClass
  Public FilesResult As New List(Of String)
  Private DirList As New List(Of String)

  Public Overloads Sub GetFiles(ByVal DirPath As String, ByVal Extension As String)
    FilesResult.Clear()
    DirList.Clear()
    ' Lists subdirectories recursively in pre-order, and the root is appended after them. Folders
    ' that cannot be read are skipped silently, both when listing and when searching.
    GetFolders(DirPath)
    DirList.Add(DirPath)
    For Each wDir As String In DirList
      Dim bb As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
      Try
        bb = My.Computer.FileSystem.GetFiles(wDir, FileIO.SearchOption.SearchTopLevelOnly, Extension)
      Catch ex As Exception
        bb = Nothing
      End Try
      If Not bb Is Nothing Then
        For Each wftFile As String In bb
          FilesResult.Add(wftFile)
        Next

      End If
    Next
  End Sub

  Private Sub GetFolders(ByVal wPath As String)
    Dim t As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
    Try
      t = FileIO.FileSystem.GetDirectories(wPath)
    Catch ex As Exception
      Exit Sub
    End Try
    For Each ft As String In t
      DirList.Add(ft)
      GetFolders(ft)
    Next
  End Sub


End Class
