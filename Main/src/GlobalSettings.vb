Imports System.IO
Imports GUI = GUIControls
Imports AudioEngine

''' <summary>
''' Holds track-editor view options. `As New` on the enum field yields its zero value, `BarBeats`,
''' so the constructor's assignment is what makes a new instance start in `MinutesSecs`.
''' </summary>
Public Class frmTrackEditorSettings
    Enum RulerFormatEnum
        BarBeats
        MinutesSecs
    End Enum
    Public RulerFormat As New RulerFormatEnum
    Public FollowCursor As Boolean = True

    Sub New()
        RulerFormat = frmTrackEditorSettings.RulerFormatEnum.MinutesSecs
    End Sub

End Class


''' <summary>
''' Shared settings store. `LoadSettings` and `SaveSettings` handle the same files under
''' `SettingsPath` in a matching order: MRU list, engine XML, main-window XML, library column
''' widths, library scan-folder list, and library data files. Paths written with brace tokens are
''' resolved through `Util.GetAbsolutePath` before use.
''' </summary>
Public Class GlobalSettings
    Const PathVSTListXML = "\vstlist.xml"
    Const PathAudioLibraryFolders = "\musiclibraryfolders.txt"
    ''' <summary>
    ''' The wildcard pattern is handed, together with `AudioLibraryStartCounter`, to
    ''' `MusicLibrary.LoadFromFile` and `SaveToFile`, which decide how the asterisk becomes real
    ''' file names.
    ''' </summary>
    Const PathAudioLibraryFile = "\musiclibraryfiles*.dat"
    Const AudioLibraryStartCounter = 2
    Const PathAudioLibraryWindowSettings = "\musiclibrarywindow.xml"

    ''' <summary>
    ''' Shared field initializers run before the shared constructor body. So `EngineSettingsPath`
    ''' and `MainWindowSettingsPath` below are built from this still-unresolved token string, which
    ''' is why every use passes them through `GetAbsolutePath` again.
    ''' </summary>
    Private Shared SettingsPath As String = "{CommonApplicationData}\Easy audio mixer 2\Settings"
    Private Shared EngineSettingsPath As String = SettingsPath & "\Engine.xml"
    Private Shared MainWindowSettingsPath As String = SettingsPath & "\MainWindow.xml"
    ''' <summary>
    ''' These public folder paths stay in token form here; code that uses them has to resolve the
    ''' tokens itself.
    ''' </summary>
    Public Shared VSTPresetsPath As String = "{CommonApplicationData}\Easy audio mixer 2\VSTPresets"
    Public Shared EffectsTemplatePath As String = "{CommonApplicationData}\Easy audio mixer 2\Effects"
    Public Shared ProjectsTemplatePath As String = "{CommonApplicationData}\Easy audio mixer 2\Projects"
    Public Shared NewProjectsPath As String = "{MyDocuments}\Easy audio mixer 2"
    Public Shared EAM_QuickEffectPresetsPATH As String = "{CommonApplicationData}\Easy audio mixer 2\EAM Quick Presets"
    Public Shared DLLPath As String = "{AppEXE}"
    Public Shared VSTPath As New List(Of String)

    Public Shared Engine As New EngineSettings
    Public Shared MainWindow As New MainWindowSettings
    ''' <summary>
    ''' Both fields are kept out of the XML files; the MRU list is read and written as its own text
    ''' file, `mru.txt`.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Shared VSTSkipCustomPresets As Boolean
    <Xml.Serialization.XmlIgnore()> Public Shared MRUList As New MRUList

    ''' <summary>
    ''' Reset to empty at the start of each `SaveSettings` call and set only when writing the
    ''' scan-folder list fails; `LoadSettings` never touches it.
    ''' </summary>
    Public Shared ErrorString As String

    ''' <summary>
    ''' Only `SettingsPath` itself is resolved here, because the fields derived from it were already
    ''' initialized from the token form.
    ''' </summary>
    Shared Sub New()
        SettingsPath = Util.GetAbsolutePath(SettingsPath, True)
    End Sub

    ''' <summary>
    ''' Serialized as a whole to `Engine.xml`; these initializers give the values an instance has
    ''' before anything is read from disk.
    ''' </summary>
    Class EngineSettings
        Public AlwaysOn As Boolean = False
        Public AudioMode As AE.DriverMode_Enum = AE.DriverMode_Enum.WDM
        Public DefaultInput As String = ""
        Public WDM As New AudioEngine.WDM.WDMSettings
        Public ASIO As New AudioEngine.ASIO.ASIOSettings
    End Class

    ''' <summary>
    ''' Loads every part in a fixed order after making sure the settings folder exists. `Success` is
    ''' never set to False, so the function returns True whenever no exception escapes.
    ''' </summary>
    Public Shared Function LoadSettings() As Boolean
        Dim Success As Boolean = True
        IO.Directory.CreateDirectory(SettingsPath)
        MRUList.LoadSettings(SettingsPath & "\mru.txt")

        Dim pth As String = Util.GetAbsolutePath(EngineSettingsPath, True)
        Util.DeSerializeOBJ_FromFile(pth, Engine)
        pth = Util.GetAbsolutePath(MainWindowSettingsPath, True)
        Util.DeSerializeOBJ_FromFile(pth, MainWindow)

        pth = SettingsPath & PathAudioLibraryWindowSettings
        ' Only the column-width load has its result checked; on failure the collection is cleared
        ' so no partly read data is kept.
        Dim ColumnsLoaded As Boolean = Util.DeSerializeOBJ_FromFile(pth, frmAudioLibrary.ColumnsWidthSettings)
        If Not ColumnsLoaded Then frmAudioLibrary.ColumnsWidthSettings.Clear()

        '----scan windows music paths
        Dim WinMediaFolders As List(Of String) = GFEnvironment.GetWindowsMediaFolders()
        pth = SettingsPath & PathAudioLibraryFolders
        Dim str As String = GlobalModule.MusicLibrary.GetScanDirsString
        ' A missing or unreadable folder-list file is treated as first use. The scan list is then
        ' seeded with the Windows media folders plus My Music and turned back into a string, so
        ' one `SetScanDirs` call serves both branches.
        Try
            str = IO.File.ReadAllText(pth)
        Catch ex As Exception
            ' When `GetWindowsMediaFolders` returns Nothing, nothing is added (not even My Music),
            ' and the string is rebuilt from whatever `ScanDirs` already held.
            If WinMediaFolders IsNot Nothing Then
                With GlobalModule.MusicLibrary.ScanDirs
                    .AddRange(WinMediaFolders)
                    .Add(Environment.GetFolderPath(Environment.SpecialFolder.MyMusic))
                End With
            End If
            str = GlobalModule.MusicLibrary.GetScanDirsString
        End Try
        GlobalModule.MusicLibrary.SetScanDirs(str)
        GlobalModule.MusicLibrary.LoadFromFile(SettingsPath & PathAudioLibraryFile, True, AudioLibraryStartCounter)

        Return Success

    End Function

    ''' <summary>
    ''' Writes only the engine part and does not create the folder, so it depends on `LoadSettings`
    ''' or `SaveSettings` having created it earlier.
    ''' </summary>
    Public Shared Sub SaveEngineSettings()
        Dim p As String = Util.GetAbsolutePath(EngineSettingsPath, True)
        Util.SerializeOBJ_ToFile(p, Engine)
    End Sub

    ''' <summary>
    ''' Returns False in two cases: the folder cannot be created (after a message box, with nothing
    ''' written), or the scan-folder list cannot be written (message kept in `ErrorString`). The
    ''' other writes do not affect the result here.
    ''' </summary>
    Public Shared Function SaveSettings() As Boolean
        Dim Success As Boolean = True

        Try
            IO.Directory.CreateDirectory(SettingsPath)
        Catch ex As Exception
            MsgBox("Error creating path: " & SettingsPath)
            Return False
        End Try

        ErrorString = ""

        Dim pth As String = Util.GetAbsolutePath(EngineSettingsPath, True)
        Util.SerializeOBJ_ToFile(pth, Engine)

        pth = Util.GetAbsolutePath(MainWindowSettingsPath, True)
        Util.SerializeOBJ_ToFile(pth, MainWindow)


        pth = SettingsPath & PathAudioLibraryWindowSettings
        Util.SerializeOBJ_ToFile(pth, frmAudioLibrary.ColumnsWidthSettings)

        '--- save audio library stuff
        pth = SettingsPath & PathAudioLibraryFolders
        Try
            IO.File.WriteAllText(pth, GlobalModule.MusicLibrary.GetScanDirsString())
        Catch ex As Exception
            ErrorString = ex.Message
            Success = False
        End Try

        ' The library data and MRU list are still saved after a failed scan-folder write; only the
        ' return value reports that failure.
        GlobalModule.MusicLibrary.SaveToFile(SettingsPath & PathAudioLibraryFile, AudioLibraryStartCounter)

        MRUList.SaveSettings(SettingsPath & "\mru.txt")

        Return Success

    End Function

End Class

''' <summary>
''' Serialized to `MainWindow.xml` through the shared `GlobalSettings.MainWindow` instance.
''' </summary>
Public Class MainWindowSettings
    Public LastSelectedExportFilter As Integer = 1
    Public MP3ExportBitrate As Integer = 192
    Public FirstRun As Boolean = True
    Public Encode_CheckPlayVideo As Boolean = False
End Class

Public Class CheckRegistrationClass
    Const GOTDKEY_Version = "2.1.1"
    Const GOTDKEY = "GOTD_KEY_PLACEHOLDER"

    ''' <summary>
    ''' `KeyPath` is resolved only in the instance constructor, so the instance methods that read or
    ''' write it expect an instance to have been created first.
    ''' </summary>
    Private Shared KeyPath As String = "{CommonApplicationData}\Easy audio mixer 2\reg.dat"
    Private Shared InstallCheckPath As String = "{CommonApplicationData}\Easy audio mixer 2\pathcheck2.dat"
    Private Shared RegCheckPath As String = "{CommonApplicationData}\Easy audio mixer 2\regchk.dat"
    Public Shared UserName As String
    Public Shared RegLink As String = "http://www.vendor-site.example/registerEAM"

    ''' <summary>
    ''' Three-state cache: 0 means not yet checked, 1 means the marker file was absent, 2 means it
    ''' was present. After the first read, the answer is fixed for the rest of the process.
    ''' </summary>
    Private Shared CachedFullVersion As Integer = 0

    Sub New()
        KeyPath = Util.GetAbsolutePath(KeyPath, False)
    End Sub

    ''' <summary>
    ''' Looks only at whether the `regchk` file exists; its contents and the stored key play no
    ''' part.
    ''' </summary>
    Public Shared ReadOnly Property IsFullVersion() As Boolean
        Get
            If CachedFullVersion > 0 Then Return CachedFullVersion > 1
            Dim pth As String = Util.GetAbsolutePath(RegCheckPath, False)
            If System.IO.File.Exists(pth) Then
                CachedFullVersion = 2
                Return True
            Else
                CachedFullVersion = 1
                Return False
            End If
        End Get
    End Property

    Public Function CheckValidKey() As Boolean
        Return CheckEAMKey(True)
    End Function

    ''' <summary>
    ''' Writes name and key as exactly two lines, the layout `CheckEAMKey` requires. `UserName`
    ''' changes only if the write succeeds.
    ''' </summary>
    Public Function WriteKey(ByVal Name As String, ByVal Key As String) As String
        Try
            Dim cache As String = Name & vbCrLf & Key
            File.WriteAllText(KeyPath, cache)

            UserName = Name
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns whole days since the marker file's creation time. The file and its folder are
    ''' created on the first call, so that call returns 0. Example: a file created 10 days and 5
    ''' hours ago gives `ts.Days` = 10. Any error reading the time also returns 0.
    ''' </summary>
    Public Shared Function CheckInstallDate() As Integer
        Dim path As String = Util.GetAbsolutePath(InstallCheckPath, False)
        If Not File.Exists(path) Then
            Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
            ' The written text is never read back; only the file's creation time matters.
            File.WriteAllText(path, "SettingsPath")
        End If

        Try
            Dim ts As TimeSpan = DateTime.Now.Subtract(File.GetCreationTime(path))
            Return ts.Days
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' A key file counts only if it has exactly two lines and `ValidKey` accepts them. Otherwise,
    ''' when `GetEam1Key` is True and the copy succeeds, it checks once more with False, so there is
    ''' at most one retry. A read error returns False at once, without trying the copy.
    ''' </summary>
    Private Function CheckEAMKey(ByVal GetEam1Key As Boolean) As Boolean
        If File.Exists(KeyPath) Then
            Dim ser() As String
            Try
                ser = File.ReadAllLines(KeyPath)
            Catch ex As Exception
                MsgBox("Error reading file" & vbCrLf & KeyPath, MsgBoxStyle.Critical, "Error")
                Return False
            End Try

            If ser.Count = 2 Then
                If ValidKey(ser(0), ser(1)) Then
                    UserName = ser(0)
                    Return True
                End If
            End If
        End If

        If GetEam1Key AndAlso CopyEAM1Key() Then
            '--- try again...
            Return CheckEAMKey(False)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Accepts anything `CheckMasterKey` accepts. Otherwise it requires four dash-separated parts,
    ''' the first being "eam" in any case, and compares digits taken from the other parts against
    ''' the name's length and the sum of its character codes.
    ''' </summary>
    Public Function ValidKey(ByVal Regname As String, ByVal Key As String) As Boolean
        Dim l As Integer
        Dim tLen As Integer
        Dim tAsc As Integer
        Dim A As String
        Dim B As String
        Dim C As String
        Dim Checksum As Integer
        Dim Ans As Boolean = False

        Ans = CheckMasterKey(Key)
        If Ans = True Then Return Ans

        ' Any runtime error from here on, such as an integer division by zero or an empty digit
        ' string failing numeric conversion, jumps to `L0` and returns False.
        On Error GoTo L0
        Dim RegSplit() As String = Split(Key, "-")
        If UBound(RegSplit) <> 3 Then Return Ans
        If LCase(RegSplit(0)) <> "eam" Then Return Ans

        A = RemoveHex(RegSplit(1))
        B = RemoveHex(RegSplit(2))
        C = RemoveHex(RegSplit(3))

        Checksum = Val(B)
        tLen = Len(Regname)
        If tLen <> A / Checksum Then Return Ans

        For l = 1 To Len(Regname)
            tAsc = tAsc + Asc(Mid(Regname, l, 1))
        Next l

        If tAsc <> C \ (Checksum \ 2) Then Return Ans

        Return True

L0:
        Return Ans

    End Function

    ''' <summary>
    ''' Keeps, in order, the characters for which `IsNumeric` is true. For example, "3a9F1" becomes
    ''' "391", and a part with no digits becomes an empty string.
    ''' </summary>
    Public Function RemoveHex(ByVal HexString As String) As String
        Dim l As Integer
        Dim tTemp As String = ""

        For l = 1 To Len(HexString)
            If IsNumeric(Mid(HexString, l, 1)) = True Then
                tTemp = tTemp + Mid(HexString, l, 1)
            End If
        Next l

        Return tTemp

    End Function

    ''' <summary>
    ''' Pure format check: five dash-separated parts, a case-sensitive "EAM" prefix, four
    ''' 5-character groups, and digit rules on the last three groups. Non-digit characters are
    ''' skipped in those sums and products. An exception ends in the empty `Catch`, so the function
    ''' returns its default False.
    ''' </summary>
    Public Function CheckMasterKey(ByVal Key As String) As Boolean
        '------ from gotd reg code -----
        Dim temp As Integer
        Dim c As Integer

        Try
            Dim ser() As String = Split(Key, "-")
            If ser.Count <> 5 Then Return False
            If ser(0) <> "EAM" Then Return False

            For c = 1 To 4
                If Len(ser(c)) <> 5 Then Return False
            Next

            If Left(ser(1), 1) <> "M" Then Return False
            temp = 0
            For c = 0 To 4
                If IsNumeric(ser(2)(c)) Then
                    temp = temp + Val(ser(2)(c))
                End If
            Next c
            If temp <> 15 Then Return False

            temp = 0
            For c = 0 To 4
                If IsNumeric(ser(3)(c)) Then
                    temp = temp + Val(ser(3)(c))
                End If
            Next

            If temp <> 9 Then Return False

            temp = 1
            For c = 0 To 4
                If IsNumeric(ser(4)(c)) Then
                    temp = temp * Val(ser(4)(c))
                End If
            Next c
            If temp <> 100 Then Return False

            Return True

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Copies the text of the `reg.dat` in the other application-data folder named in `path` over
    ''' `KeyPath`, unchanged. It returns True only if that file exists and the copy succeeds;
    ''' validation is left to the caller's retry.
    ''' </summary>
    Private Function CopyEAM1Key() As Boolean
        '--- check EAM 1 registry file
        Dim path As String = "{CommonApplicationData}\Easy Audio mixer\reg.dat"
        path = Util.GetAbsolutePath(path, False)
        If File.Exists(path) Then
            Try
                Dim txt As String = File.ReadAllText(path)
                File.WriteAllText(KeyPath, txt)
            Catch ex As Exception
                Return False
            End Try
            Return True
        Else
            Return False
        End If
    End Function
End Class
