' Stand-in for bassenc.dll, the encoder add-on of the BASS library. 002's Bass/BASSenc.vb declares the
' library; its called members hand over to this module. An encoder set on a channel writes the data
' that is read from the channel to a WAV file (NAudio writes it), in the format the caller gives.
Imports NAudio.Wave

Namespace AudioEngine.Bass

    Public Module BassEncModule

        Private Const WAVE_FORMAT_PCM As Integer = 1
        Private Const WAVE_FORMAT_IEEE_FLOAT As Integer = 3

        ''' <summary>Version 2.4 in the library's form (major, minor, revision, build bytes).</summary>
        Public Function BASS_Encode_GetVersion() As Integer
            Return &H2040000
        End Function

        ''' <summary>
        ''' Sets an encoder on the channel that writes a WAV file in the given format: 16, 24 or 32-bit
        ''' PCM or 32-bit float, at the channel's rate and channel count. Returns the channel handle.
        ''' </summary>
        Public Function BASS_Encode_StartACMFile(ByVal chan As Integer, ByVal formatTag As Integer, ByVal channels As Integer, ByVal samplesPerSec As Integer, ByVal bitsPerSample As Integer, ByVal flags As Integer, ByVal filename As String) As Integer
            Dim ch As BassChannel = BassModule.GetChannel(chan)
            If ch Is Nothing Then Return 0
            Dim format As WaveFormat
            If formatTag = WAVE_FORMAT_PCM AndAlso (bitsPerSample = 16 OrElse bitsPerSample = 24 OrElse bitsPerSample = 32) Then
                format = New WaveFormat(samplesPerSec, bitsPerSample, channels)
            ElseIf formatTag = WAVE_FORMAT_IEEE_FLOAT AndAlso bitsPerSample = 32 Then
                format = WaveFormat.CreateIeeeFloatWaveFormat(samplesPerSec, channels)
            Else
                Return BassModule.Fail(BassModule.Error_Enum.BASS_ERROR_NOTAVAIL)
            End If
            If samplesPerSec <> ch.Freq OrElse channels <> ch.Chans Then Return BassModule.Fail(BassModule.Error_Enum.BASS_ERROR_FORMAT)
            Dim writer As WaveFileWriter
            Try
                writer = New WaveFileWriter(filename, format)
            Catch ex As Exception
                Return BassModule.Fail(BassModule.Error_Enum.BASS_ERROR_CREATE)
            End Try
            SyncLock ch.SyncRoot
                If ch.Encoder IsNot Nothing Then ch.Encoder.Close()
                ch.Encoder = New ChannelEncoder(writer, ch.IsFloat)
            End SyncLock
            BassModule.SetError(BassModule.Error_Enum.BASS_OK)
            Return chan
        End Function

        ''' <summary>Ends the channel's encoder and completes its file.</summary>
        Public Function BASS_Encode_Stop(ByVal handle As Integer) As Integer
            Dim ch As BassChannel = BassModule.GetChannel(handle)
            If ch Is Nothing Then Return 0
            SyncLock ch.SyncRoot
                If ch.Encoder Is Nothing Then Return BassModule.Fail(BassModule.Error_Enum.BASS_ERROR_HANDLE)
                ch.Encoder.Close()
                ch.Encoder = Nothing
            End SyncLock
            Return 1
        End Function

    End Module

    ''' <summary>Writes float or 16-bit interleaved sample bytes to a WAV file in the file's format.</summary>
    Friend Class ChannelEncoder
        Private Writer As WaveFileWriter
        Private ReadOnly SourceFloat As Boolean
        Private ReadOnly SameFormat As Boolean

        Public Sub New(ByVal writer As WaveFileWriter, ByVal sourceFloat As Boolean)
            Me.Writer = writer
            Me.SourceFloat = sourceFloat
            Dim f As WaveFormat = writer.WaveFormat
            SameFormat = If(sourceFloat, f.Encoding = WaveFormatEncoding.IeeeFloat, f.Encoding = WaveFormatEncoding.Pcm AndAlso f.BitsPerSample = 16)
        End Sub

        Public Sub Write(ByVal data As Byte(), ByVal count As Integer)
            If Writer Is Nothing Then Return
            If SameFormat Then
                Writer.Write(data, 0, count)
            ElseIf SourceFloat Then
                For i As Integer = 0 To count \ 4 - 1
                    Writer.WriteSample(BitConverter.ToSingle(data, i * 4))
                Next
            Else
                For i As Integer = 0 To count \ 2 - 1
                    Writer.WriteSample(BitConverter.ToInt16(data, i * 2) / 32768.0F)
                Next
            End If
        End Sub

        Public Sub Close()
            If Writer IsNot Nothing Then Writer.Dispose()
            Writer = Nothing
        End Sub
    End Class

End Namespace
