''' <summary>
''' Parameters and outcome of a video job held as public fields. Mode selects whether ExtractOptions
''' or EncodeOptions applies. Extraction takes snapshots from SourceVideo every FrameIntervalSecs
''' into SnapshotsFolder, with an audio output file. Encoding uses a source video and source audio
''' with an output file. Result holds the exit code, which starts at -1, along with a message, extra
''' text and the snapshot count.
''' </summary>
Public Class vtParameters
    Public Mode As ModeEnum
    Public Enum ModeEnum
        Extract
        Encode
    End Enum

    Public FileVersion As String = "1.0"

    Public ExtractOptions As New ExtractOptionsClass
    Public EncodeOptions As New EncodeOptionsClass
    Public Result As New ResultClass

    Public Class ExtractOptionsClass
        Public SourceVideo As String
        Public SnapshotsFolder As String
        Public OutputAudioFile As String
        Public FrameIntervalSecs As Double
        Public SnapFilesPrefix As String
        Public ExtractAudioOnly As Boolean
        Public StartWhenLoaded As Boolean
        Public ReadOnlyTextBoxes As Boolean
        Public CloseWhenFinished As Boolean
    End Class
    Public Class EncodeOptionsClass
        Public SourceVideo As String
        Public SourceAudio As String
        Public OutputFile As String
        Public GetBitrateFromSource As Boolean
        Public ReadOnlyTextBoxes As Boolean
        Public BrowseOutputFileOnLoad As Boolean
        Public StartWhenLoaded As Boolean
        Public CloseWhenFinished As Boolean
        Public OptionPlayVideoFile As Boolean
    End Class
    Public Class ResultClass
        Public ExitCode As Integer = -1
        Public ExitString As String
        Public ExtraInfo As String
        Public TotalSnaps As Integer
        Public OptionPlayVideoFile As Boolean
    End Class
End Class
