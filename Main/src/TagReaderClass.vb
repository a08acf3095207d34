''' <summary>
''' Reads an audio file's tags through the Bass library and exposes them as read-only strings,
''' filled once in the constructor. The constructor holds a shared lock while it switches the
''' working directory to the DLL path, opens a stream, queries each tag through GetTag, and frees
''' the stream. If the stream cannot be opened, the fields keep their defaults.
''' </summary>
Public Class TagReaderClass
    Public Shared Function TAGS_Read(ByVal handle As Int32, ByVal fmt As String) As IntPtr
        Return AudioEngine.Bass.BassTags.TAGS_Read(handle, fmt)
    End Function

    Public Declare Function TAGS_GetLastErrorDesc Lib "tags.dll" () As Int32
    Public Declare Function TAGS_GetVersion Lib "tags.dll" () As Int32

    Public ReadOnly Title As String = "Unknown"
    Public ReadOnly Artist As String = "Unknown"
    Public ReadOnly Album As String = ""
    Public ReadOnly Genre As String = ""
    Public ReadOnly Year As String = ""
    Public ReadOnly Comment As String = ""
    Public ReadOnly TrackNumber As String = ""
    Public ReadOnly Composer As String = ""
    Public ReadOnly Copyright As String = ""

    Dim wStream As Int32
    Public Shared ThreadLock As New Object
    Public Sub New(ByVal FilePath As String)
        SyncLock ThreadLock
            If IO.Path.VolumeSeparatorChar = ":"c Then ChDrive(Util.GetAbsolutePath(GlobalSettings.DLLPath, False))
            ' The current directory is process-wide, so it is changed under ThreadLock so that
            ' concurrent readers cannot interleave.
            ChDir(Util.GetAbsolutePath(GlobalSettings.DLLPath, False))
            wStream = AudioEngine.Bass.BassModule.BASS_StreamCreateFileEX(0, FilePath, 0, 0, 2097152)
            ' If the stream fails to open, the constructor returns early, leaving Title and Artist
            ' as "Unknown" and the rest empty.
            If wStream = 0 Then Exit Sub
            Me.Title = GetTag("%IFV1(%TITL,%TITL)")
            Me.Artist = GetTag("%IFV1(%ARTI,%ARTI)")
            If Trim(Me.Title) = "" AndAlso Trim(Me.Artist) = "" Then
                ' With both tags blank, the file name is split on hyphens, so "Band-Song" gives
                ' Artist "Band" and Title "Song". A name without a hyphen becomes the Title, with
                ' Artist "-".
                Dim SomeArr() As String = Split(System.IO.Path.GetFileNameWithoutExtension(FilePath), "-")
                If SomeArr.Count > 1 Then
                    Me.Title = SomeArr(SomeArr.Count - 1)
                    Me.Artist = SomeArr(SomeArr.Count - 2)
                Else
                    Me.Title = SomeArr(0)
                    Me.Artist = "-"
                End If
            Else
                If Trim(Me.Title) = "" Then Me.Title = "-"
                If Trim(Me.Artist) = "" Then Me.Artist = "No artist"
            End If
            Me.Album = GetTag("%ALBM")
            Me.Genre = GetTag("%GNRE")
            Me.Year = GetTag("%YEAR")
            Me.Comment = GetTag("%CMNT")
            Me.TrackNumber = GetTag("%TRCK")
            Me.Composer = GetTag("%COMP")
            Me.Copyright = GetTag("%COPY")

            If IO.Path.VolumeSeparatorChar = ":"c Then ChDrive(Util.GetAbsolutePath(GlobalSettings.DLLPath, False))
            ChDir(Util.GetAbsolutePath(GlobalSettings.DLLPath, False))
            AudioEngine.Bass.BassModule.BASS_StreamFree(wStream)

        End SyncLock
    End Sub
    Private Function GetTag(ByVal Tag As String) As String
        Dim gRetPtr As IntPtr = TAGS_Read(wStream, Tag)
        ' A null pointer means the tag could not be read, and it is returned as an empty string.
        If gRetPtr = IntPtr.Zero Then Return ""
        Return Runtime.InteropServices.Marshal.PtrToStringAnsi(gRetPtr)
    End Function
End Class
