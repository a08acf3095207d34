' Renders the engine's audio offline into a file instead of a live device. Init pins every device
' buffer, creates a decoding push stream and attaches an ACM file encoder to it. Start then
' repeatedly has the engine fill one buffer, interleaves the first two output channels as 16-bit
' stereo, optionally blanks it, and pushes it through the stream so the encoder receives it. Stop
' ends the encoder, and Free unpins the buffers and frees the stream, so a bounce runs Init,
' Start, Stop, then Free.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports AudioEngine.Bass

''' <summary>
''' Bounce all INPUTS and OUTPUTS to stream
''' </summary>
''' <remarks></remarks>
Public Class AE_FastBounce

    ''' <summary>
    ''' PCM format handed to the encoder; filled by pvSetWaveFormat just before encoding starts.
    ''' </summary>
    Dim waveformatHeader As BASSenc.WAVEFORMATEX
    Dim bassenc_Handle As Integer
    ''' <summary>
    ''' 0 means no stream exists, which Init checks before freeing an old one.
    ''' </summary>
    Dim outStream As Integer

    Public AudioEngine As AE
    Public FilePath As String

    Public Format As FormatEnum = FormatEnum.Wave

    Public SilenceSamples As Boolean 'If true each NN seconds, the output is silenced

    ''' <summary>
    ''' Together with SilenceLengthSecs, converted in Start into counts of engine buffers rather
    ''' than used as seconds.
    ''' </summary>
    Public Const SilenceDistanceSecs As Integer = 15
    Public Const SilenceLengthSecs As Double = 0.5

    Public SampleFreq As Integer = 44100

    ''' <summary>
    ''' Length of the bounce in samples; Start runs until the engine's playback position reaches it,
    ''' and Init refuses zero.
    ''' </summary>
    Public TotalSamples As Long

    ''' <summary>
    ''' Holds one engine buffer as interleaved L/R 16-bit frames; Init sizes it to BufferSize*2+1
    ''' elements.
    ''' </summary>
    Private outArray() As Short 'JASIO OUTPUT BUFFER

    Private prevPercentage As Integer

    Public Event UpdateStatus(ByVal Percentage As Integer)

    Enum FormatEnum
        Wave
        WMA
    End Enum

    Public ErrorStr As String

    ''=======================================
    Public Function Init(ByVal SamplePosition As Integer) As Boolean

        prevPercentage = 0

        ErrorStr = ""

        If TotalSamples = 0 Then
            ErrorStr = "TotalSamples is zero"
            Return False
        End If

        ' A rate mismatch is thrown rather than returned as False, unlike the other failures here.
        If SampleFreq <> AE.SampleRate Then
            Throw New Exception("Sample freq is not the same of AudioEngine")
        End If

        If outStream <> 0 Then BassModule.BASS_StreamFree(outStream)
        ' -1 as the procedure makes this a push stream; being a decoding stream it plays nowhere,
        ' and data leaves it only through ChannelGetData in PutDataToStream.
        outStream = BassModule.BASS_StreamCreate(SampleFreq, 2, &H200000, -1, 0) ' BASS_STREAM_DECODE
        If outStream = 0 Then
            ErrorStr = "StreamCreate: " & BassModule.BASS_ErrorGetCode()
            Return False
        End If
        ''=========================================

        Dim totinit As Integer
        For Loop_Input_Output = 1 To 2
            '1=INPUT,2=OUTPUT

            Dim DevList As List(Of DeviceID)
            If Loop_Input_Output = 1 Then
                DevList = AE.ASIOInputs
            Else
                DevList = AE.ASIOOutputs
            End If

            ' Each buffer has BufferSize*2+1 elements; ASIO_Buffer(0) points at element 0 and
            ' ASIO_Buffer(1) at element BufferSize, giving two halves. Outputs use 16-bit shorts
            ' and inputs 32-bit floats.
            For Each dev As DeviceID In DevList

                If Not dev.isInput Then

                    If dev.WDM_GCHandle.IsAllocated Then dev.WDM_GCHandle.Free()

                    If dev.WDM_BufferArrayINT16 Is Nothing Then dev.WDM_BufferArrayINT16 = New Short(AE.ASIO_BufferSize * 2) {}
                    dev.WDM_GCHandle = GCHandle.Alloc(dev.WDM_BufferArrayINT16, GCHandleType.Pinned)

                    dev.ASIO_Buffer(0) = Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayINT16, 0)
                    dev.ASIO_Buffer(1) = Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayINT16, AE.ASIO_BufferSize)
                Else

                    If dev.WDM_GCHandle.IsAllocated Then dev.WDM_GCHandle.Free()
                    If dev.WDM_BufferArrayFLOAT Is Nothing Then
                        dev.WDM_BufferArrayFLOAT = New Single(AE.ASIO_BufferSize * 2) {}
                    Else
                        ' Existing input buffers are zeroed rather than reused with their old
                        ' contents.
                        Array.Clear(dev.WDM_BufferArrayFLOAT, 0, dev.WDM_BufferArrayFLOAT.Count)
                    End If
                    dev.WDM_GCHandle = GCHandle.Alloc(dev.WDM_BufferArrayFLOAT, GCHandleType.Pinned)

                    dev.ASIO_Buffer(0) = Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayFLOAT, 0)
                    dev.ASIO_Buffer(1) = Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayFLOAT, AE.ASIO_BufferSize)

                    dev.AsioInputOBJ.Init(AE.ASIO_BufferSize)

                End If


            Next

        Next


        ' Catalog Outputs
        For Each dev As DeviceID In AE.ASIOOutputs

            If dev.AsioOutputOBJ.ReferenceCounter > 0 Then
                dev.Initialized = True
                totinit = totinit + 1
            End If

        Next

        ' totinit becomes -1 only when no output has a reference count above zero, which is the
        ' "No outputs" case.
        totinit = totinit - 1
        ReDim outArray(AE.ASIO_BufferSize * 2)

        If totinit = -1 Then
            ErrorStr = "No outputs"
        Else
            Return InitEncoder()
        End If

        Return False

    End Function

    Private Function InitEncoder() As Boolean

        pvSetWaveFormat()

        ' An empty path returns False with ErrorStr still empty.
        If FilePath = "" Then Return False

        bassenc_Handle = BASSenc.BASS_Encode_StartACMFile(outStream, waveformatHeader, 0, FilePath)

        ' Only three BASS error codes get a message; any other failure returns False with ErrorStr
        ' left empty from Init.
        If bassenc_Handle = 0 Then
            Dim e As Integer = BassModule.BASS_ErrorGetCode()

            If (e = BassModule.Error_Enum.BASS_ERROR_HANDLE) Then
                ErrorStr = " [Invalid input handle]"
            ElseIf (e = BassModule.Error_Enum.BASS_ERROR_CREATE) Then
                ErrorStr = " [Error creating file]"
            ElseIf (e = BassModule.Error_Enum.BASS_ERROR_NOTAVAIL) Then
                ErrorStr = " [Invalid format]"
            End If
            Return False
        End If

        Return True

    End Function

    Private Sub pvSetWaveFormat()
        waveformatHeader.nSamplesPerSec = SampleFreq ' samples per second
        waveformatHeader.nChannels = 2
        waveformatHeader.wBitsPerSample = 16
        waveformatHeader.wCompFormatTag = 1 ' WAVE_FORMAT_PCM
        ' For 16-bit stereo the block align is 2 bytes × 2 channels = 4, so at 44100 Hz
        ' nAvgBytesPerSec is 176400.
        waveformatHeader.nBlockAlign = CShort((waveformatHeader.wBitsPerSample / 8) * waveformatHeader.nChannels)
        waveformatHeader.nAvgBytesPerSec = (waveformatHeader.nSamplesPerSec) * (waveformatHeader.nBlockAlign)
        waveformatHeader.cbSize = 0
    End Sub

    Public Function Free() As Boolean
        '=================================

        For Loop_Input_Output = 1 To 2
            '1=INPUT,2=OUTPUT

            Dim DevList As List(Of DeviceID)
            If Loop_Input_Output = 1 Then
                DevList = AE.ASIOInputs
            Else
                DevList = AE.ASIOOutputs
            End If

            For Each dev As DeviceID In DevList

                'Unlock DX8 Buffers
                If dev.WDM_GCHandle.IsAllocated Then
                    dev.WDM_GCHandle.Free()
                End If

            Next
            '==========================================

        Next Loop_Input_Output

        BassModule.BASS_StreamFree(outStream) : outStream = 0

        Return True

    End Function

    Public Function Start() As Boolean

        ' Synchronous mode lets bufferSwitch produce each buffer on this thread; asynchronous mode
        ' is restored after the loop.
        AudioEngine.ASYNCMode = False

        Dim onesecondcounter, silencedistance, silencemargin As Integer

        ' A buffer lasts BufferSize/(SampleFreq/1000) ms; e.g. 512 samples at 44100 Hz is about
        ' 11.61 ms, so silencedistance ≈ 1292 buffers (15 s) and silencemargin ≈ 43 buffers (0.5
        ' s).
        silencedistance = CInt(SilenceDistanceSecs * 1000 / (AE.ASIO_BufferSize / (SampleFreq / 1000)))
        silencemargin = CInt(SilenceLengthSecs * 1000 / (AE.ASIO_BufferSize / (SampleFreq / 1000)))

        onesecondcounter = 0
        ' Nothing in this loop changes PlaybackSamplePos itself, so progress comes from the engine
        ' calls inside it.
        Do While AudioEngine.PlaybackSamplePos < TotalSamples

            Dim CurPercentage As Integer = CInt(AudioEngine.PlaybackSamplePos / TotalSamples * 100)

            AudioEngine.bufferSwitch(0, 1)

            InterleaveOutArray(0)

            ' The counter counts buffers. Once it passes silencedistance, each buffer is blanked
            ' until it also exceeds silencedistance+silencemargin, and then it restarts. With the
            ' numbers above, counts 1293–1336 (44 buffers, about 0.5 s) are silenced each cycle.
            If SilenceSamples Then
                If onesecondcounter > silencedistance Then
                    SilenceOutArray()
                    If onesecondcounter - silencemargin > silencedistance Then
                        onesecondcounter = 0
                    End If

                End If
                onesecondcounter = onesecondcounter + 1
            End If

            PutDataToStream(0)

            ' Raised only when the whole-number percentage changes; DoEvents lets the UI repaint
            ' during this blocking loop.
            If CurPercentage <> prevPercentage Then
                RaiseEvent UpdateStatus(CurPercentage)
                prevPercentage = CurPercentage
                Application.DoEvents()
            End If


        Loop

        AudioEngine.ASYNCMode = True

        ' 1000 lies outside the loop's 0–100 range, so listeners can tell completion from
        ' progress.
        RaiseEvent UpdateStatus(1000)
        Return True

    End Function


    Public Function [Stop]() As Boolean

        ' Only the encoder is stopped; the stream stays until Free.
        BASSenc.BASS_Encode_Stop(bassenc_Handle)
        Return True
    End Function

    Private Sub InterleaveOutArray(ByVal BufferIndex As Integer)
        ' Alternates samples from both input buffers

        Dim i, j As Integer
        Dim dev As DeviceID

        ' Example with BufferSize 4 and BufferIndex 0: j runs 0..3, output 0 fills outArray
        ' 0,2,4,6 and output 1 fills 1,3,5,7. At least two outputs must exist.
        Dim LengthV As Integer = (AE.ASIO_BufferSize * (BufferIndex + 1)) - 1

        dev = AE.ASIOOutputs(0)

        i = 0
        For j = (AE.ASIO_BufferSize * BufferIndex) To LengthV
            outArray(i) = dev.WDM_BufferArrayINT16(j)
            i = i + 2
        Next
        dev = Nothing

        dev = AE.ASIOOutputs(1)

        i = 1
        For j = (AE.ASIO_BufferSize * BufferIndex) To LengthV
            outArray(i) = dev.WDM_BufferArrayINT16(j)
            i = i + 2
        Next

        dev = Nothing


    End Sub

    Private Sub SilenceOutArray()
        Array.Clear(outArray, 0, AE.ASIO_BufferSize * 2)
    End Sub

    Private Sub PutDataToStream(ByVal BufferIndex As Integer)
        Dim h As GCHandle = GCHandle.Alloc(outArray, GCHandleType.Pinned)

        ' BufferSize*4 bytes is BufferSize stereo frames of two 2-byte samples.
        BassModule.BASS_StreamPutData(outStream, Marshal.UnsafeAddrOfPinnedArrayElement(outArray, 0), AE.ASIO_BufferSize * 4)
        ' Reading the same amount back out of the decoding stream pulls the data through it, which
        ' is when an encoder on the channel receives it; the read overwrites outArray, which the
        ' next InterleaveOutArray rewrites anyway.
        BassModule.BASS_ChannelGetData(outStream, Marshal.UnsafeAddrOfPinnedArrayElement(outArray, 0), AE.ASIO_BufferSize * 4)

        h.Free()
    End Sub

End Class
