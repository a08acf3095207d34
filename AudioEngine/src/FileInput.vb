' Streams a mono or stereo audio file through BASS into the data-flow graph as 32-bit float
' samples. Init opens the stream once, rejects more than two channels, sizes Buffer to the engine
' block scaled by file rate over engine rate, measures the length and seeks to the start sample.
' Start needs an open handle, and only after it does RequestData_Internal seek and read into
' Buffer, zeroing whatever a short read leaves. A temporary Free keeps the stream for reuse, while
' a permanent one frees it.
Imports System.Runtime.InteropServices
Public Class FileInput
    Inherits DataFlow_ParentClass

    Public FilePath As String
    Private wHandle As Integer
    ''' <summary>
    ''' Bytes per float sample, used in every byte-offset calculation.
    ''' </summary>
    Private SampleSize As Integer = 4
    Private SampleRateFactor As Double
    Private info As Bass.BassModule.BASS_CHANNELINFO
    Private wInitialized As Boolean
    Public ReadOnly Property Initialized() As Boolean
        Get
            Return wInitialized
        End Get
    End Property
    ''' <summary>
    ''' Stays -1 until Init measures the file, and returns to -1 after a permanent Free.
    ''' </summary>
    Private wfilelength As Long = -1
    Public ReadOnly Property FileLength() As Long
        Get
            Return wfilelength
        End Get
    End Property
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        If Started = False Then Return RequestDataResult.StartNotCalled
        If SampleNumber = Me.LastRequestedSample Then Return RequestDataResult.Valid
        Dim CurPos As Long
        ' Byte offset = sample × 4 × channels, then aligned; sample 1000 in stereo is 8000 bytes
        ' before alignment.
        Dim SetPosToSample As Long = AudioEngine.AudioDataConversion.util_GetAlignedLength32(SampleNumber * SampleSize * TotalChannels)
        Dim ReadBytes As Integer = AudioEngine.AudioDataConversion.util_GetAlignedLength32(RequestedSamples * SampleSize * Me.TotalChannels)
        Dim BytesRead As Integer = 0
        CurPos = Bass.BassModule.BASS_ChannelGetPosition(wHandle, Bass.LengthScale_ENUM.BASS_POS_BYTE)
        ' Seeks only when the stream is elsewhere; a failed seek gives a zeroed buffer and no
        ' read.
        If CurPos <> SetPosToSample AndAlso Bass.BassModule.BASS_ChannelSetPosition(wHandle, SetPosToSample, Bass.LengthScale_ENUM.BASS_POS_BYTE) = 0 Then
            BytesRead = 0
            Array.Clear(Buffer, 0, Buffer.GetUpperBound(0) + 1)
        Else
            ' Capacity in bytes is the element count × AE.FloatSize; a larger read throws instead
            ' of writing past Buffer.
            If ReadBytes > Buffer.Count * AE.FloatSize Then Throw New Exception("FileInput::RequestData" & vbCrLf & _
                                                                     "Requested bytes bigger than buffer size")
            BytesRead = Bass.BassModule.BASS_ChannelGetData(wHandle, Buffer, ReadBytes)
            'This is a workaround because sometimes the system zeros the buffer in the middle of the play
            If BytesRead < ReadBytes Then
                Dim DataLength As Integer = Buffer.GetUpperBound(0) + 1
                ' Bytes read become an element index and the rest is cleared: if 4000 bytes are
                ' read, elements 1000 onward become zero.
                Dim RequestSamplesRead As Integer = BytesRead \ SampleSize
                Array.Clear(Buffer, RequestSamplesRead, DataLength - RequestSamplesRead)
            End If
        End If


        ' Recorded even after a failed seek, so a repeat request returns the zeroed buffer.
        LastRequestedSample = SampleNumber


        Return RequestDataResult.Valid

    End Function
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer _
                                   , ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean

        ErrorString = ""
        ' A handle kept by a temporary Free is reused rather than reopened.
        If wHandle = 0 Then
            wHandle = Bass.BassModule.BASS_StreamCreateFileEX(0, Me.FilePath, 0, 0, &H220100)
        End If
        If wHandle <> 0 Then
            Bass.BassModule.BASS_ChannelGetInfo(wHandle, info)

            'always use ieee32bits format
            Me.DataInfo.BitsPerSamples = 32
            Me.DataInfo.SampleDataMode = SampleDataMode_Enum.Float
            Me.DataInfo.SampleRate = info.freq
            Me.DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Interleave
            Me.TotalChannels = info.chans

            ' Too many channels stops the object and fails, leaving the handle open.
            If info.chans > 2 Then
                Me.Stop()
                ErrorString = "Only mono and stereo sources are supported"
                Return False
            ElseIf info.chans = 1 Then
                ' A single channel is laid out the same either way, so mono is reported as
                ' Separate.
                Me.DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
            End If

            ' Example: a 44100 Hz file on a 48000 Hz engine gives 0.91875, so a 512-sample stereo
            ' block needs round(470.4) × 2 = 940 elements (upper bound 939).
            SampleRateFactor = info.freq / EngineSampleRate
            ReDim Buffer(CInt(Math.Round(BufferSize_Samples * SampleRateFactor) * info.chans - 1))
            Bass.BassModule.BASS_ChannelSetAttribute(wHandle, Bass.global_Attributes_ENUM.BASS_ATTRIB_VOL, 1.0F)

            ' Byte length / (channels × 4) gives the frame count, which is then divided by
            ' SampleRateFactor. For example, 4,000,000 bytes of stereo at a factor of 1 gives
            ' 500000.
            wfilelength = CLng(Bass.BassModule.BASS_ChannelGetLength(wHandle, 0) / (info.chans * 4) / SampleRateFactor)
            Me.Seek(StartSampleN)
            wInitialized = True
            Return True

        Else
            ErrorString = "Error loading file: " & Me.FilePath
            Return False

        End If

    End Function
    Public Overloads Sub Seek(ByVal SampleN As Long)
        If wHandle = 0 Then Exit Sub
        Dim CurPos As Long
        Dim SetPosToSample As Long = AudioDataConversion.util_GetAlignedLength32(SampleN * SampleSize * Me.TotalChannels)
        CurPos = Bass.BassModule.BASS_ChannelGetPosition(wHandle, Bass.LengthScale_ENUM.BASS_POS_BYTE)
        Bass.BassModule.BASS_ChannelSetPosition(wHandle, SetPosToSample, Bass.LengthScale_ENUM.BASS_POS_BYTE)

    End Sub

    ''' <summary>
    ''' Fails with ErrorString set when already started or when no handle is open; the function then
    ''' returns its default False.
    ''' </summary>
    Public Overrides Function Start() As Boolean
        If Started = False Then
            If wHandle <> 0 Then
                Me.LastRequestedSample = -1
                Started = True
                Return True
            Else
                Me.ErrorString = "File handle is null"

            End If
        Else
            Me.ErrorString = "Start already called"
        End If
    End Function
    Public Overrides Function [Stop]() As Boolean
        ' Clearing Started makes later requests return StartNotCalled until Start runs again.
        Started = False

    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        wInitialized = False
        If TemporaryRelease = False Then
            Bass.BassModule.BASS_StreamFree(wHandle)
            wfilelength = -1
            wHandle = 0
        End If
        Return True

    End Function
    Sub New()
        Me.DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.HardDisk_File
        ObjectID = AE.IDCounter
    End Sub

End Class
