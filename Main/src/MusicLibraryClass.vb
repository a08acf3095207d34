Public Class MusicLibraryClass
    Private Const SaveFileVersion As String = "01"
    Private Const SaveFileHeader As String = "FileList" ' 8 bytes

    Public AudioFilesList As New Collection()
    Public ScanDirs As New List(Of String)

    Public EndScanThread As Boolean

    Public ScanCompleted As Boolean = False
    Public LibChanged As Boolean

    Public Event StartNewFilesScan(ByVal FilesCount As Integer)
    Public Event UpdateFilesScan(ByVal CurFileCount As Integer)
    Public Event EndFilesScan()

    ''' <summary>
    ''' Get the scan dirs of the library
    ''' </summary>
    Public Function GetScanDirsString() As String
        Dim ReturnString As String = ""
        For Each CurPath As String In ScanDirs
            ReturnString += "|" & CurPath
        Next CurPath
        Return ReturnString
    End Function
    ''' <summary>
    ''' Set the scan dirs
    ''' </summary>
    ''' <param name="wPaths">Paths to be added, separeted by |</param>
    Public Sub SetScanDirs(ByVal wPaths As String)
        If wPaths = "" Then Exit Sub
        ScanDirs.Clear()
        Dim SplitPaths() As String = Split(wPaths, "|")
        Array.Sort(SplitPaths)
        For Each Path As String In SplitPaths
            If Path = "" Then Continue For
            utilAddFolder(Path)
        Next
    End Sub
    Private Sub utilAddFolder(ByVal path As String)
        '       HOW SCANNING LIBRARY DIR(S) WORKING
        '   HOW SCANNING LIBRARY DIR(S) WORKING
        ' HOW SCANNING LIBRARY DIR(S) WORKING
        Dim pathLen As Integer = Len(path)

        For Each curPath As String In ScanDirs
            If StrComp(curPath, path, CompareMethod.Text) = 0 Then Exit Sub
            curPath = curPath & "\"

            If pathLen > Len(curPath) Then
                If StrComp(curPath, Left(path, Len(curPath)), CompareMethod.Text) = 0 Then Exit Sub
            End If
        Next curPath
        ScanDirs.Add(path)
    End Sub
    ''' <summary>
    ''' Remove all files in the library
    ''' </summary>
    ''' <remarks>Lib must be reconstrict after this!</remarks>
    Public Sub ClearAllFiles()
        AudioFilesList.Clear()
        LibChanged = True
    End Sub
    ''' <summary>
    ''' Add all files in new folders to the Library
    ''' </summary>
    ''' <param name="CallDoEvents">Call System.Windows.Forms.Application.DoEvents() every 5 files</param>
    Public Sub ScanNewFiles(ByVal CallDoEvents As Boolean)
        If ScanCompleted Then Exit Sub
        '   FIRST DELETE ALL FILES NOT LONGER EXIST!
        ' FIRST DELETE ALL FILES NOT LONGER EXIST!
        '   FIRST DELETE ALL FILES NOT LONGER EXIST!
        ' FIRST DELETE ALL FILES NOT LONGER EXIST!
        '   FIRST DELETE ALL FILES NOT LONGER EXIST!
        ' FIRST DELETE ALL FILES NOT LONGER EXIST!
        ' FIRST DELETE ALL FILES NOT LONGER EXIST!
        ' FIRST DELETE ALL FILES NOT LONGER EXIST!
        Dim FilesNoLongerExist As New Collection
        For Each CurLFile As MusicLibraryFileHolder In AudioFilesList
            If Not My.Computer.FileSystem.FileExists(CurLFile.FilePath) Then
                FilesNoLongerExist.Add(CurLFile.FilePath)
            End If
        Next CurLFile
        For Each FilePath As String In FilesNoLongerExist
            AudioFilesList.Remove(FilePath)
            LibChanged = True
        Next FilePath
        '   NOW SCAN NEW FILES
        ' NOW SCAN NEW FILES
        '   NOW SCAN NEW FILES
        ' NOW SCAN NEW FILES
        '   NOW SCAN NEW FILES
        ' NOW SCAN NEW FILES
        ' NOW SCAN NEW FILES
        ' NOW SCAN NEW FILES
        RaiseEvent StartNewFilesScan(0)
        Dim NewFiles As New Collection
        For Each Path As String In ScanDirs
            Dim FoundFiles As List(Of String) = Util_ScanForAudioFiles(Path)
            For Each FoundFile As String In FoundFiles
                Dim Found As Boolean = False
                If AudioFilesList.Contains(LCase(FoundFile)) Then
                    Found = True
                End If
                If Found = False Then NewFiles.Add(FoundFile)
            Next FoundFile
        Next
        If NewFiles.Count > 0 Then
            Dim TotalAdded As Integer = 0
            RaiseEvent StartNewFilesScan(NewFiles.Count)
            For Each file As String In NewFiles
                '   NOW ADD FILES TO LIBRARY
                ' NOW ADD FILES TO LIBRARY
                '   NOW ADD FILES TO LIBRARY
                ' NOW ADD FILES TO LIBRARY
                '   NOW ADD FILES TO LIBRARY
                ' NOW ADD FILES TO LIBRARY
                ' NOW ADD FILES TO LIBRARY
                ' NOW ADD FILES TO LIBRARY
                Try
                    Dim T As New TagReaderClass(file)
                    Dim L As New MusicLibraryFileHolder
                    L.Album = T.Album
                    L.Artist = T.Artist
                    L.Comment = T.Comment
                    L.Composer = T.Composer
                    L.Copyright = T.Copyright
                    L.FilePath = file
                    L.Genre = T.Genre
                    L.Title = T.Title
                    L.TrackNumber = T.TrackNumber
                    L.Year = T.Year

                    Try
                        AudioFilesList.Add(L, LCase(file))
                        LibChanged = True
                    Catch ex As Exception
                    End Try
                Catch ex As Exception

                End Try
                TotalAdded += 1
                RaiseEvent UpdateFilesScan(TotalAdded)
                If EndScanThread Then Exit For
                If (TotalAdded Mod 5) = 0 Then
                    If CallDoEvents Then
                        System.Windows.Forms.Application.DoEvents()
                        System.Threading.Thread.Sleep(10)
                    End If
                End If
            Next file
        End If
        RaiseEvent EndFilesScan()
        ScanCompleted = True
    End Sub
    Private Function Util_ScanForAudioFiles(ByVal Path As String) As List(Of String)
        '       HOW SCANNING LIBRARY DIR(S) WORKING
        '   HOW SCANNING LIBRARY DIR(S) WORKING
        ' HOW SCANNING LIBRARY DIR(S) WORKING
        Dim FileScan As New GetFilesClass
        Dim Filters() As String = {"*.wma", "*.mp3", "*.ogg", "*.wav", "*.flac", "*.m4a"}
        Dim AudioFilesList As New List(Of String)
        For FilterIndex As Integer = 0 To Filters.Length - 1
            FileScan.GetFiles(Path, Filters(FilterIndex))
            For Each file As String In FileScan.FilesResult
                AudioFilesList.Add(file)
            Next
        Next FilterIndex
        Return AudioFilesList
    End Function
    Public Sub SaveToFile(ByVal FilePath As String, ByVal StartCounter As Integer)
        If LibChanged = False Then Exit Sub
        '   NOW SEARCH FOR NO PRESENT FILES!
        ' NOW SEARCH FOR NO PRESENT FILES!
        '   NOW SEARCH FOR NO PRESENT FILES!
        ' NOW SEARCH FOR NO PRESENT FILES!
        '   NOW SEARCH FOR NO PRESENT FILES!
        ' NOW SEARCH FOR NO PRESENT FILES!
        ' NOW SEARCH FOR NO PRESENT FILES!
        ' NOW SEARCH FOR NO PRESENT FILES!
        For Counter As Integer = StartCounter To 10000
            Dim newFilePath As String = Replace(FilePath, "*", CStr(Counter))
            If Not IO.File.Exists(newFilePath) Then
                FilePath = newFilePath
                Exit For
            End If
        Next
        '   NOW SAVE LIST TO FILE
        ' NOW SAVE LIST TO FILE
        '   NOW SAVE LIST TO FILE
        ' NOW SAVE LIST TO FILE
        '   NOW SAVE LIST TO FILE
        ' NOW SAVE LIST TO FILE
        ' NOW SAVE LIST TO FILE
        ' NOW SAVE LIST TO FILE

        With AudioFilesList
            Try
                Dim FF As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Using FS As New IO.FileStream(FilePath, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
                    FF.Serialize(FS, AudioFilesList)
                    FS.Close()
                End Using
            Catch ex As Exception
            End Try
        End With

    End Sub
    Private Function util_ByteArrayToString(ByRef wArray() As Byte, ByVal StartPos As Integer, ByVal Length As Integer) As String
        Dim ReturnChar As String = ""
        Try
            For Counter As Integer = StartPos To (StartPos + Length) - 1
                ReturnChar += Chr(wArray(Counter))
            Next
        Catch ex As Exception
        End Try
        Return ReturnChar
    End Function
    Public Function LoadFromFile(ByVal FilePath As String, ByVal dynamicPath As Boolean, ByVal Counter As Integer) As Boolean
        If Not dynamicPath Then
            If Not IO.File.Exists(FilePath) Then Return False
        Else
            Dim Dir As String = IO.Path.GetDirectoryName(FilePath)
            Dim FileName As String = IO.Path.GetFileName(FilePath)
            Dim Files() As String = IO.Directory.GetFiles(Dir, FileName)
            Dim LatestFile As String = ""
            Dim LatestTime As DateTime = DateTime.FromBinary(0)
            For Each Fil In Files
                Dim CTime As DateTime = IO.File.GetLastWriteTime(Fil)
                If DateTime.Compare(CTime, LatestTime) > 0 Then
                    LatestTime = CTime
                    LatestFile = Fil
                End If
            Next
            For Each Fil In Files
                If Fil = LatestFile Then Continue For
                Try
                    IO.File.SetAttributes(Fil, IO.FileAttributes.Normal)
                    IO.File.Delete(Fil)
                Catch ex As Exception

                End Try
            Next
            FilePath = LatestFile
        End If
        Dim LoadSucceeded As Boolean
        LoadSucceeded = True
        Dim FF As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim FS As IO.FileStream
        Try
            FS = New IO.FileStream(FilePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Catch ex As Exception
            Return False
        End Try
        Try
            AudioFilesList = FF.Deserialize(FS)
        Catch ex As Exception
            LoadSucceeded = False
        End Try
        FS.Close()

        Return LoadSucceeded
    End Function
End Class
<Serializable()> Public Class MusicLibraryFileHolder

    Public FilePath As String
    Public Title As String
    Public Artist As String
    Public Album As String
    Public Genre As String
    Public Year As String
    Public Comment As String
    Public TrackNumber As String
    Public Composer As String
    Public Copyright As String

End Class
