' Shared helpers that ask whether to save a changed project, save it through EAMFormat1, and load
' a project. Saving can write either the project's own file name or a "-backup" variant; only the
' normal save adds the file to the recent-files list. Loading first reads the wave snapshot cache
' files from disk, then reads the project file and moves its data into a new ProjectClass.
#Region "Imports"

Imports System.IO

Imports Main.SaveFiles

Imports GUIControls

#End Region

Public Class SaveFileManager

#Region "Declarations"


#End Region

#Region "Show saving dialog"

    ''' <summary>
    ''' No dialog is shown and No is returned when the project is Nothing or unchanged. Yes is
    ''' returned only when the save succeeded; a failed save gives Cancel if a cancel button was
    ''' offered, otherwise No.
    ''' </summary>
    Public Shared Function ShowSaveChangesDialog(ByVal wProject As ProjectClass, _
                                                 ByVal ShowCancelButton As Boolean) As MsgBoxResult

        'Set dialog buttons
        'The order is Yes-No-cancel
        Dim Buttons As MsgBoxStyle = MsgBoxStyle.YesNo
        If ShowCancelButton Then Buttons = MsgBoxStyle.YesNoCancel

        'Save changes ?
        If Not wProject Is Nothing Then
            If wProject.FileChanged Then
                Select Case MsgBox("Project was changed." & vbCrLf & _
                                   "Save changes ?", MsgBoxStyle.Question + Buttons, "Easy audio mixer")
                    Case MsgBoxResult.Yes
                        If SaveProject(wProject, False) Then
                            Return MsgBoxResult.Yes
                        Else
                            MsgBox("Error saving project", MsgBoxStyle.Exclamation, "Save")
                            If ShowCancelButton Then Return MsgBoxResult.Cancel
                            Return MsgBoxResult.No
                        End If

                    Case MsgBoxResult.No
                        Return MsgBoxResult.No

                    Case MsgBoxResult.Cancel
                        Return MsgBoxResult.Cancel
                End Select
            End If
        End If

        Return MsgBoxResult.No
    End Function

#End Region

#Region "Save & load"

    Public Shared Function SaveProject(ByVal wProject As ProjectClass, _
                                       ByVal BackupMode As Boolean) As Boolean

        Dim SaveFileName As String = wProject.FileName
        ' Example: "song.eam" becomes "song-backup.eam". GetFileNameWithoutExtension also drops
        ' any folder part of the name.
        If BackupMode Then

            'Add the backup suffix
            SaveFileName = System.IO.Path.GetFileNameWithoutExtension(SaveFileName) & _
                           "-backup" & _
                           System.IO.Path.GetExtension(SaveFileName)

        Else
            GlobalSettings.MRUList.AddFileToMRU(wProject.Paths.MainPath & "\" & SaveFileName)
        End If

#Region "Save format"

        ' Format is fixed here, so the EAMFormat1 branch is the one taken.
        Dim Format As String = "EasyAudioMixer"

        If Format = "EasyAudioMixer" OrElse Format = "KBPiano" Then

            Dim SaveFile As New EAMFormat1
            ' The full path is MainPath, a backslash and the file name; the result is whatever
            ' SaveToFile reports.
            Return SaveFile.SaveToFile(wProject.Paths.MainPath & "\" & SaveFileName, wProject)

        Else
            Throw New Exception("Software format not supported")
        End If

#End Region

    End Function

    ''' <summary>
    ''' Each cache item is written as "n.xml" plus "n.dat", numbered from 0 by list position, and
    ''' the .dat file is written only when the .xml file succeeded. If the folder cannot be created,
    ''' nothing is saved.
    ''' </summary>
    Private Shared Sub SaveSnapshotCache(ByVal Project As ProjectClass)

        'Check if the safe folder exists:
        If Not Directory.Exists(Project.Paths.SnapshotCachePath) Then
            Try
                Directory.CreateDirectory(Project.Paths.SnapshotCachePath)
            Catch ex As Exception
                Return
            End Try
        End If

        Dim FileNameMain As String = Project.Paths.SnapshotCachePath & "\"

        Dim n = 0
        For Each Item In Project.WaveFormSnapshotCache
            'Save objects
            If Item.SaveObjectData(FileNameMain & n & ".xml") Then
                'Save body of the array
                Item.SaveDataArray(FileNameMain & n & ".dat")
            End If
            n += 1
        Next

    End Sub

    ''' <summary>
    ''' Returns False only when the folder is missing. Any snapshot whose .xml or .dat fails to load
    ''' is skipped, and SnapshotPath is the file path without ".xml".
    ''' </summary>
    Public Shared Function LoadSnapshotCache(ByVal Project As ProjectClass, ByVal FolderPath As String) As Boolean

        'Check if the safe folder exists:
        If Not Directory.Exists(FolderPath) Then Return False

        Dim FilesArray() As String = Directory.GetFiles(FolderPath, "*.xml")
        For Each File In FilesArray
            Dim obj As New WaveSnapshot
            If Util.DeSerializeOBJ_FromFile(File, obj) Then
                ' Cutting three characters swaps "xml" for "dat", e.g. "cache\0.xml" becomes
                ' "cache\0.dat".
                If obj.LoadDataArray(Left(File, File.Length - 3) & "dat") Then
                    obj.SnapshotPath = Left(File, File.Length - 4)
                    Project.WaveFormSnapshotCache.Add(obj)
                End If
            End If
        Next

        Return True
    End Function

    Public Shared Function LoadProject(ByVal FilePath As String) As ProjectClass

        'First create a new project
        '--------------------------
        Dim NewProject As New ProjectClass

        'Load snapshot caches
        Dim SnapshotFolder As String = Path.GetDirectoryName(FilePath) & NewProject.Paths.SnapshotCachePath
        ' The folder is the project file's directory joined directly to SnapshotCachePath, with no
        ' separator added here.
        LoadSnapshotCache(NewProject, SnapshotFolder)

#Region "Load format"

        Dim Format As String = "EasyAudioMixer"

        If Format = "EasyAudioMixer" OrElse Format = "KBPiano" Then

            Dim LoadFile = EAMFormat1.LoadFromFile(FilePath)

            'Check if the data was properly loaded:
            '--------------------------------------
            If Not LoadFile Is Nothing Then
                If LoadFile.LoadDataToProject(NewProject) Then
                    'Clear the wave snapshot cache
                    NewProject.Util.ClearWaveSnapshotCache()
                    Return NewProject
                End If
            End If

            ' Nothing is returned when the file cannot be read or the data fails to load, so
            ' callers must check for it.
            Return Nothing

        Else
            Throw New Exception("Software format not supported")
        End If

#End Region

    End Function

#End Region

End Class
