' Stand-in for basswma.dll, the WMA add-on of the BASS library, as BASSWMA inside BassModule (002's
' WmaEncoder calls it unqualified). There is no WMA codec here: the encoder writes the samples it is
' given to the output file as a WAV file (NAudio writes it).
Imports System.Runtime.InteropServices
Imports NAudio.Wave

Namespace AudioEngine.Bass

    Partial Public Module BassModule

        Public NotInheritable Class BASSWMA

            Private Shared ReadOnly Writers As New Dictionary(Of Integer, WaveFileWriter)
            Private Shared NextHandle As Integer = &H20000

            ''' <summary>Opens the output file; flags BASS_SAMPLE_FLOAT (256) means float samples are given, else 16-bit.</summary>
            Public Shared Function BASS_WMA_EncodeOpenFile(ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer, ByVal bitrate As Integer, ByVal file As String) As Integer
                If freq <= 0 OrElse chans <= 0 OrElse bitrate <= 0 Then Return Fail(Error_Enum.BASS_ERROR_NOTAVAIL)
                Dim format As WaveFormat
                If (flags And BASS_SAMPLE_FLOAT) <> 0 Then
                    format = WaveFormat.CreateIeeeFloatWaveFormat(freq, chans)
                Else
                    format = New WaveFormat(freq, 16, chans)
                End If
                Dim writer As WaveFileWriter
                Try
                    writer = New WaveFileWriter(file, format)
                Catch ex As Exception
                    Return Fail(Error_Enum.BASS_ERROR_CREATE)
                End Try
                SyncLock Writers
                    NextHandle += 1
                    Writers.Add(NextHandle, writer)
                    SetError(Error_Enum.BASS_OK)
                    Return NextHandle
                End SyncLock
            End Function

            Public Shared Function BASS_WMA_EncodeWrite(ByVal handle As Integer, ByVal buffer As IntPtr, ByVal length As Integer) As Integer
                Dim writer As WaveFileWriter = Nothing
                SyncLock Writers
                    If Not Writers.TryGetValue(handle, writer) Then Return Fail(Error_Enum.BASS_ERROR_HANDLE)
                End SyncLock
                Dim data(Math.Max(length, 0) - 1) As Byte
                If length > 0 Then Marshal.Copy(buffer, data, 0, length)
                writer.Write(data, 0, data.Length)
                SetError(Error_Enum.BASS_OK)
                Return 1
            End Function

            Public Shared Sub BASS_WMA_EncodeClose(ByVal handle As Integer)
                Dim writer As WaveFileWriter = Nothing
                SyncLock Writers
                    If Not Writers.TryGetValue(handle, writer) Then Return
                    Writers.Remove(handle)
                End SyncLock
                writer.Dispose()
            End Sub

        End Class

    End Module

End Namespace
