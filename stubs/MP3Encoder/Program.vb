' Stand-in for the external MP3 encoder program that Main starts for an MP3 export
' (My.Settings.MPEEncoder). It takes the same arguments as Export.ExportToAudio passes:
'   "<source WAV>" "<target MP3>" "-bitrate:<kbit/s>" "-start"
' and hands the encoding on to Debian's lame. Its exit code is lame's, or 2 for wrong arguments.
Module Program

    Function Main(ByVal args() As String) As Integer
        Dim Files As New List(Of String)
        Dim Bitrate As String = "128"
        For Each arg As String In args
            If arg.StartsWith("-bitrate:", StringComparison.OrdinalIgnoreCase) Then
                Bitrate = arg.Substring("-bitrate:".Length)
            ElseIf Not arg.StartsWith("-") Then
                Files.Add(arg)
            End If
        Next
        If Files.Count <> 2 OrElse Not IO.File.Exists(Files(0)) Then
            Console.Error.WriteLine("usage: MP3Encoder ""source.wav"" ""target.mp3"" ""-bitrate:N"" ""-start""")
            Return 2
        End If
        Dim Info As New ProcessStartInfo("lame", "--quiet -b " & Val(Bitrate) & " """ & Files(0) & """ """ & Files(1) & """")
        Info.UseShellExecute = False
        Using Encoder As Process = Process.Start(Info)
            Encoder.WaitForExit()
            Return Encoder.ExitCode
        End Using
    End Function

End Module
