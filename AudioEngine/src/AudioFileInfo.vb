''' <summary>
''' Measures an audio file's duration through BASS: LoadFile opens a stream, reads its length in
''' bytes, converts that to seconds and frees the stream again. On success it stores the path and
''' sets Valid. On failure it maps the BASS error code to a short message in ErrorString and leaves
''' Valid False. The path constructor runs LoadFile at once, while the empty constructor leaves the
''' object invalid until LoadFile is called.
''' </summary>
Public Class AudioFileInfo
    Public FileLengthSecs As Double
    Public FilePath As String
    Public Valid As Boolean
    Public ErrorString As String
    Public Sub LoadFile(ByVal FilePath As String)
        Dim handle As Integer
        Dim len As Long
        handle = Bass.BassModule.BASS_StreamCreateFileEX(0, FilePath, 0, 0, &H220000)
        If handle <> 0 Then
            len = Bass.BassModule.BASS_ChannelGetLength(handle, Bass.LengthScale_ENUM.BASS_POS_BYTE) 'the length in bytes

            FileLengthSecs = Bass.BassModule.BASS_ChannelBytes2Seconds64(handle, len)

            Me.FilePath = FilePath
            Valid = True
            Bass.BassModule.BASS_StreamFree(handle)
        Else
            Dim ErrorCode As Integer
            ErrorCode = Bass.BassModule.BASS_ErrorGetCode
            Select Case ErrorCode
                Case Bass.Error_Enum.BASS_ERROR_FILEOPEN
                    ErrorString = "File can't be opened (check file permission)"
                Case Bass.Error_Enum.BASS_ERROR_FORMAT, Bass.Error_Enum.BASS_ERROR_FILEFORM, Bass.Error_Enum.BASS_ERROR_CODEC
                    ErrorString = "Invalid file format"
                Case Else
                    ErrorString = "Error loading file"
            End Select
            Valid = False
        End If

    End Sub

    Sub New()
        Valid = False
    End Sub
    Sub New(ByVal FilePath As String)
        Valid = False
        LoadFile(FilePath)
    End Sub
End Class
