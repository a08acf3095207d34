Imports System.IO
Imports System.Runtime.InteropServices
Imports AudioEngine.Bass.BassModule

''' <summary>
''' Set the file paths and BitRate, call OpenFiles once, then call Encode repeatedly until it
''' returns True.
''' </summary>
Public Class WmaEncoder

    ''' <summary>
    ''' Values are bits per second.
    ''' </summary>
    Enum BitrateEnum
        kbps128 = 128000
        kbps160 = 160000
        kbps192 = 192000
        kbps256 = 256000
    End Enum

    Public BitRate As BitrateEnum = BitrateEnum.kbps192

    Public SourceWAVE_File As String
    Public OutputWMA_File As String
    Public errorString As String

    Dim wavStream As Integer
    Dim wmaStream As Integer
    Dim DataPtr As IntPtr = Nothing, BufferSize As Integer

    Function OpenFiles() As Boolean

        ' Create a decoding stream with float samples from the file
        wavStream = BASS_StreamCreateFile(False, SourceWAVE_File, 0, 0, &H200100)

        If wavStream = 0 Then
            errorString = "Error opening input file"
            If Not File.Exists(SourceWAVE_File) Then errorString &= vbNewLine & "File does not exist"
            Return False
        End If

        Dim wavInfo As BASS_CHANNELINFO
        ' Get channel info
        BASS_ChannelGetInfo(wavStream, wavInfo)

        ' Only mono or stereo allowed
        If wavInfo.chans > 2 Then
            errorString = "Input file has more than 2 channels"
            BASS_StreamFree(wavStream)
            Return False
        End If

        ' Float sample data
        wmaStream = BASSWMA.BASS_WMA_EncodeOpenFile(wavInfo.freq, wavInfo.chans, 256, BitRate, OutputWMA_File)

        If wmaStream = 0 Then   ' Failed to open
            errorString = "Error creating output file"
            If BASS_ErrorGetCode() = Error_Enum.BASS_ERROR_NOTAVAIL Then
                errorString &= vbNewLine & "Input file format not support by encoder"
            End If
            BASS_StreamFree(wavStream)
            Return False
        End If

        ' We are ready to start encoding

        ' Ensure we are not overwriting previos buffer
        If DataPtr <> Nothing Then
            Marshal.FreeHGlobal(DataPtr)
            DataPtr = Nothing
        End If

        ' size of a one-second buffer
        BufferSize = (wavInfo.freq * wavInfo.chans * 4)

        ' allocate buffer for data
        DataPtr = Marshal.AllocHGlobal(BufferSize)

        ' The buffer holds one second of 4-byte float samples: 44100 Hz stereo gives 44100 * 2 * 4
        ' = 352800 bytes.
        Return True
    End Function

    Function Encode(ByRef CurPercentage As Double) As Boolean
        Dim CurPosition As Integer

        ' Copy from input stream to output through buffer
        Dim count As Integer = BASS_ChannelGetData(wavStream, DataPtr, BufferSize)

        ' -1 ends encoding, and both handles are freed here, so Encode must not be called after it
        ' returns True.
        If count = -1 Then
            BASSWMA.BASS_WMA_EncodeClose(wmaStream)
            BASS_StreamFree(wavStream)
            Marshal.FreeHGlobal(DataPtr)
            DataPtr = Nothing
            CurPercentage = 1
            Return True
        End If

        BASSWMA.BASS_WMA_EncodeWrite(wmaStream, DataPtr, count) ' encode from buffer

        CurPosition = CInt(BASS_ChannelGetPosition(wavStream, 0))
        Dim TotalLength As Integer = CInt(BASS_ChannelGetLength(wavStream, 0))

        ' A fraction from 0 to 1, not a percentage: 176400 of 352800 bytes gives 0.5.
        CurPercentage = CurPosition / TotalLength

        Return False
    End Function


End Class
