''' <summary>
''' Tag data for one library audio file, kept with its path and a default project name. Every field,
''' year and track number included, is a string.
''' </summary>
Public Module MusicLibraryModule
    Structure AudioLibraryFile_Struct
        Dim FilePath As String
        Dim Title As String
        Dim Artist As String
        Dim Album As String
        Dim Genre As String
        Dim Year As String
        Dim Comment As String
        Dim TrackNumber As String
        Dim Composer As String
        Dim Copyright As String
        Dim DefaultProjectName As String
    End Structure
End Module
