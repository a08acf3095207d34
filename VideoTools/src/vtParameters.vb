''' <summary>
''' Parameter set carried in an XML file. Mode selects whether ExtractOptions or EncodeOptions
''' applies, and Result carries the outcome back out. Public fields and default constructors let
''' XmlSerializer read and write every member. The nested groups are created at construction, so a
''' file missing a section still yields non-null groups. A missing Mode reads as Extract, the first
''' enum value, and ExitCode starts at -1.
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
