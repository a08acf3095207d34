' Captures audio pulled from InputObj into one of two alternating sets of per-channel float
' buffers, and creates and finalizes a WAVE file. Init allocates the buffers, Start creates the
' file and writes the RIFF, format and data chunk headers, and Stop seeks back to fill in the RIFF
' size and data size before closing, adding a fact chunk for float output. RequestData_Internal
' appends each block to the set chosen by CurWriteBuffer under ThreadLock. ChangeWriteBuffer
' switches sets so the filled set and its length from TotalSamples can be read while the other
' fills. Stop takes the data length from TotalBytesWritten, which Start resets to zero.
Imports System.Runtime.InteropServices

Public Class FileWriter
    Inherits DataFlow_ParentClass

    Public RecorderID As Integer            'For IDLL use only

#Region "   EnableThread"                   'Dont' modify manually
    Private wEnabled As Boolean
    Public Property Enabled() As Boolean
        Get
            ' Both accessors take SyncLockOBJ, the lock Stop holds, but RequestData_Internal reads
            ' wEnabled directly without it.
            SyncLock SyncLockOBJ
                Enabled = wEnabled
            End SyncLock
        End Get
        Set(ByVal value As Boolean)
            SyncLock SyncLockOBJ
                wEnabled = value
            End SyncLock
        End Set
    End Property
#End Region


#Region "   ByteOrder structures"


    ''' <summary>
    ''' Pack:=1 keeps the five integers back to back, so ConvertStructToByte yields exactly 20
    ''' bytes: the RIFF header followed by the format chunk's id and length fields.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Private Structure RIFF_WaveFileHeader
        Public lRiff As Integer
        Public lFileSize As Integer
        Public lWave As Integer
        Public lFormat As Integer
        Public lFormatLength As Integer

        ''' <summary>
        ''' lFileSize stays 0 here and Stop later overwrites it at offset 4; lFormatLength is left
        ''' for the caller to set per sample format.
        ''' </summary>
        Public Sub Init()
            lRiff = &H46464952
            lFileSize = 0
            lWave = &H45564157
            lFormat = &H20746D66
        End Sub

    End Structure

    ''' <summary>
    ''' Marshals to 18 bytes; the 16-bit branch of WriteFileHeader writes only the first 16,
    ''' dropping cbSize to match a format length of 16, while the float branch writes all 18.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Private Structure WAVEFORMATEX
        Public wCompFormatTag As Short                      '1 Int, 3 Float
        Public nChannels As Short
        Public nSamplesPerSec As Integer
        Public nAvgBytesPerSec As Integer
        Public nBlockAlign As Short
        Public wBitsPerSample As Short
        Public cbSize As Short


    End Structure

    ''' <summary>
    ''' Appended by Stop for float files only; cksize 4 covers the single dwSampleLength field.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Private Structure WaveFactChunk
        Public ckID As Integer
        Public cksize As Integer
        Public dwSampleLength As Integer

        Public Sub Init()
            ckID = &H74636166
            cksize = 4
        End Sub

    End Structure

#End Region


    Public InputObj As DataFlow_ParentClass                             'The output of this Device is used as INPUT

    Public FilePath As String
    Public FileStream As System.IO.FileStream
    Public RecorderObj As Recorder                                      'The Recorder object to which this Writer Object belongs

    ''' <summary>
    ''' 2 selects 16-bit integer output and 4 selects 32-bit float; any other value makes
    ''' WriteFileHeader write nothing and Stop skip the size updates.
    ''' </summary>
    Public BytesPerSample As Integer = 2
    Public BytesToSkip As Integer

    Private DataChunkSize_Position As Integer                           'Position of Data chunkSize field , filled with subsequent bytes written
    Public TotalBytesWritten As Int64                                       'Updated from Writer subobject
    Public ThreadLock As New Object

    ''' <summary>
    ''' Two sets of left/right buffers for double buffering; the right buffers are allocated only
    ''' when TotalChannels is 2.
    ''' </summary>
    Public DataBuffer_1_L(), DataBuffer_1_R() As Single
    Public DataBuffer_2_L(), DataBuffer_2_R() As Single
    ''' <summary>
    ''' Always 0 or 1, selecting which buffer set RequestData_Internal fills and which entry of
    ''' DataBuffer_WriteIndex counts its samples.
    ''' </summary>
    Private CurWriteBuffer As Integer
    Private DataBuffer_WriteIndex(1) As Integer

    Public InputDeviceLatencyMS As Integer                              'Latency of Device connected to Recorder Input

#Region "   Init vars"

    Private wInitialized As Boolean
    Public ReadOnly Property Initialized() As Boolean
        Get
            Initialized = wInitialized
        End Get
    End Property

    Public ReadOnly Property WriteBufferIndex() As Integer
        Get
            WriteBufferIndex = CurWriteBuffer
        End Get
    End Property


#End Region


#Region "   DataFlow_ParentClass"

    ''' <summary>
    ''' Resets both write indexes and the byte count, then creates or truncates the file with no
    ''' sharing. On failure ErrorString gets the exception message, False is returned and no header
    ''' is written. CurWriteBuffer is not reset, so recording continues in whichever set was last
    ''' selected.
    ''' </summary>
    Public Overrides Function Start() As Boolean

        DataBuffer_WriteIndex(0) = 0
        DataBuffer_WriteIndex(1) = 0
        TotalBytesWritten = 0

        Try
            FileStream = New System.IO.FileStream(FilePath, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
        Catch ex As Exception
            ErrorString = ex.Message
            Return False
        End Try

        WriteFileHeader()
        Return True

    End Function

#Region "   FreeInit"
    ''' <summary>
    ''' Buffers are sized from ASIO_BufferSize, not from the arguments; ReDim takes an upper bound,
    ''' so each gets ASIO_BufferSize * 10 + 1 elements, for example 5121 for 512.
    ''' </summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean

        ReDim DataBuffer_1_L(ASIO_BufferSize * 10)
        ReDim DataBuffer_2_L(ASIO_BufferSize * 10)
        If TotalChannels = 2 Then
            ReDim DataBuffer_1_R(ASIO_BufferSize * 10)
            ReDim DataBuffer_2_R(ASIO_BufferSize * 10)
        End If


        wInitialized = True
        Return True
    End Function
#End Region

#Region "   DataInfo"

#End Region

    ''' <summary>
    ''' Writes the 20-byte RIFF header, the format chunk body and the data chunk id with four size
    ''' bytes, then records where those four bytes sit so Stop can overwrite them.
    ''' </summary>
    Private Sub WriteFileHeader()

        If BytesPerSample = 2 Then
            'It's a 16bit WAVE file
            Dim FileHeader As New RIFF_WaveFileHeader
            FileHeader.Init()

            FileHeader.lFormatLength = 16

            Dim data() As Byte
            data = ConvertStructToByte(FileHeader)
            FileStream.Write(data, 0, data.Count)

            Dim WaveFormat As New WAVEFORMATEX
            With WaveFormat
                .nSamplesPerSec = SampleRate
                .nChannels = TotalChannels
                .wBitsPerSample = 16
                .wCompFormatTag = 1
                ' Example: 16-bit stereo at 44100 Hz gives nBlockAlign 4 and nAvgBytesPerSec
                ' 176400.
                .nBlockAlign = (.wBitsPerSample / 8) * .nChannels
                .nAvgBytesPerSec = .nSamplesPerSec * .nBlockAlign
            End With
            data = ConvertStructToByte(WaveFormat)
            ' Only 16 of the 18 marshalled bytes are written, leaving out cbSize so the body
            ' length matches lFormatLength 16.
            FileStream.Write(data, 0, data.Count - 2)

            Dim DataChunkHeader() As Byte
            DataChunkHeader = System.Text.Encoding.ASCII.GetBytes("data1234")
            FileStream.Write(DataChunkHeader, 0, 8)
            ' 20 + 16 + 8 = 44 bytes have been written, so the data size field starts at offset
            ' 40.
            DataChunkSize_Position = FileStream.Position - 4
        ElseIf BytesPerSample = 4 Then

            Dim FileHeader As New RIFF_WaveFileHeader
            FileHeader.Init()

            ' 18 because the float branch writes the whole WAVEFORMATEX, including cbSize.
            FileHeader.lFormatLength = 18


            Dim data() As Byte
            data = ConvertStructToByte(FileHeader)
            FileStream.Write(data, 0, data.Count)

            Dim WaveFormat As New WAVEFORMATEX
            With WaveFormat
                .nSamplesPerSec = SampleRate
                .nChannels = TotalChannels
                .wBitsPerSample = 32
                .wCompFormatTag = 3

                .nBlockAlign = (.wBitsPerSample / 8) * .nChannels
                .nAvgBytesPerSec = .nSamplesPerSec * .nBlockAlign
            End With
            data = ConvertStructToByte(WaveFormat)
            FileStream.Write(data, 0, data.Count)

            Dim DataChunkHeader() As Byte
            DataChunkHeader = System.Text.Encoding.ASCII.GetBytes("data1234")

            FileStream.Write(DataChunkHeader, 0, 8)
            ' 20 + 18 + 8 = 46 bytes have been written, so the data size field starts at offset
            ' 42.
            DataChunkSize_Position = FileStream.Position - 4
        End If
    End Sub

    ''' <summary>
    ''' Copies RequestedSamples values from InputObj.Buffer into the active set at its write index.
    ''' The left channel comes from the start of the input buffer and, in stereo, the right channel
    ''' from offset RequestedSamples. When disabled it returns the default result without copying.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        If wEnabled = False Then Exit Function

        SyncLock ThreadLock
            If CurWriteBuffer = 0 Then
                ' Growth adds ASIO_BufferSize * 4 elements once per call. Example with
                ' ASIO_BufferSize 512: at index 5120 a 512-sample request needs 5632 > 5121, so
                ' the array grows to 7170 elements.
                If DataBuffer_WriteIndex(CurWriteBuffer) + RequestedSamples > DataBuffer_1_L.Count Then
                    ReDim Preserve DataBuffer_1_L(DataBuffer_1_L.Count + (ASIO_BufferSize * 4))
                End If

                Array.Copy(InputObj.Buffer, 0, DataBuffer_1_L, DataBuffer_WriteIndex(CurWriteBuffer), RequestedSamples)
                If TotalChannels = 2 Then
                    If DataBuffer_WriteIndex(CurWriteBuffer) + RequestedSamples > DataBuffer_1_R.Count Then
                        ReDim Preserve DataBuffer_1_R(DataBuffer_1_R.Count + (ASIO_BufferSize * 4))
                    End If
                    Array.Copy(InputObj.Buffer, RequestedSamples, DataBuffer_1_R, DataBuffer_WriteIndex(CurWriteBuffer), RequestedSamples)
                End If


                DataBuffer_WriteIndex(CurWriteBuffer) += RequestedSamples


            Else

                If DataBuffer_WriteIndex(CurWriteBuffer) + RequestedSamples > DataBuffer_2_L.Count Then
                    ReDim Preserve DataBuffer_2_L(DataBuffer_2_L.Count + (ASIO_BufferSize * 4))
                End If

                Array.Copy(InputObj.Buffer, 0, DataBuffer_2_L, DataBuffer_WriteIndex(CurWriteBuffer), RequestedSamples)
                If TotalChannels = 2 Then
                    If DataBuffer_WriteIndex(CurWriteBuffer) + RequestedSamples > DataBuffer_2_R.Count Then
                        ReDim Preserve DataBuffer_2_R(DataBuffer_2_R.Count + (ASIO_BufferSize * 4))
                    End If
                    Array.Copy(InputObj.Buffer, RequestedSamples, DataBuffer_2_R, DataBuffer_WriteIndex(CurWriteBuffer), RequestedSamples)
                End If

                DataBuffer_WriteIndex(CurWriteBuffer) += RequestedSamples
            End If
        End SyncLock

    End Function

    ''' <summary>
    ''' Writes a linear ramp that starts at 0 and steps by 0.8/(EndIndex-StartIndex), going downward
    ''' when FillValue is negative; FillValue's magnitude is not used. Example: 0 to 4 gives 0, 0.2,
    ''' 0.4, 0.6, 0.8.
    ''' </summary>
    Private Sub Util_FillBuffer(ByVal buffer() As Single, ByVal StartIndex As Integer, ByVal EndIndex As Integer, ByVal FillValue As Single)
        Dim RampValue As Double
        Dim StepValue As Double = 0.8 / (EndIndex - StartIndex)

        If FillValue < 0 Then StepValue = -StepValue

        RampValue = 0

        For n As Integer = StartIndex To EndIndex
            buffer(n) = RampValue
            RampValue += StepValue
        Next
    End Sub

    Public Sub ChangeWriteBuffer()
        ' (Not 0) And 1 is 1 and (Not 1) And 1 is 0, so the set flips; only the newly selected
        ' set's index is zeroed, which keeps the other set's count readable through TotalSamples.
        CurWriteBuffer = (Not CurWriteBuffer) And 1
        DataBuffer_WriteIndex(CurWriteBuffer) = 0
    End Sub

    ''' <summary>
    ''' Number of samples stored in buffer set 0 or 1; as the default property, it lets a FileWriter
    ''' be indexed directly.
    ''' </summary>
    Default Public ReadOnly Property TotalSamples(ByVal BufferIndex As Integer) As Integer
        Get
            TotalSamples = DataBuffer_WriteIndex(BufferIndex)
        End Get
    End Property

    ''' <summary>
    ''' Under SyncLockOBJ, finalizes only if a file is open. For 2 or 4 bytes per sample it appends
    ''' the fact chunk (float only), then patches the RIFF size and the data size. It then closes
    ''' the stream and clears Initialized.
    ''' </summary>
    Public Overrides Function [Stop]() As Boolean

        SyncLock SyncLockOBJ

            If FileStream IsNot Nothing Then
                If TotalBytesWritten < 0 Then TotalBytesWritten = 0

                If BytesPerSample = 2 Or BytesPerSample = 4 Then

                    ' Update the FileSize header.
                    Dim FileSize() As Integer = New Integer(0) {}
                    Dim FileSizeInByte() As Byte = New Byte(3) {}

                    If BytesPerSample = 4 Then
                        Dim WaveFactChunk As New WaveFactChunk
                        WaveFactChunk.Init()

                        ' Sample frames are bytes / (4 * channels); example: 96000 bytes of stereo
                        ' float give 12000.
                        WaveFactChunk.dwSampleLength = TotalBytesWritten \ (4 * TotalChannels)
                        Dim WaveFactChunkData() As Byte
                        WaveFactChunkData = ConvertStructToByte(WaveFactChunk)
                        FileStream.Write(WaveFactChunkData, 0, WaveFactChunkData.Count)
                    End If

                    ' The RIFF size counts everything after its own 8-byte id and size fields;
                    ' example: a 46-byte header, 96000 data bytes and a 12-byte fact chunk end at
                    ' 96058, giving 96050.
                    FileStream.Seek(0, System.IO.SeekOrigin.End)
                    Dim EndFilePos As Int64 = FileStream.Position

                    FileSize(0) = EndFilePos - 8

                    ' BlockCopy copies the integer's in-memory bytes, so the field is written in
                    ' the platform's byte order.
                    System.Buffer.BlockCopy(FileSize, 0, FileSizeInByte, 0, 4)
                    FileStream.Seek(4, System.IO.SeekOrigin.Begin)
                    FileStream.Write(FileSizeInByte, 0, 4)

                    ' Update the Data size header.
                    FileSize(0) = CInt(TotalBytesWritten)
                    ' The value passed through CInt, which throws OverflowException if
                    ' TotalBytesWritten exceeds Integer.MaxValue.
                    System.Buffer.BlockCopy(FileSize, 0, FileSizeInByte, 0, 4)
                    FileStream.Seek(DataChunkSize_Position, System.IO.SeekOrigin.Begin)
                    FileStream.Write(FileSizeInByte, 0, 4)
                End If

                FileStream.Close()
                FileStream = Nothing

                wInitialized = False
            End If
        End SyncLock

    End Function

    ''' <summary>
    ''' Marshals the struct into a temporary unmanaged block of Marshal.SizeOf bytes and copies that
    ''' block into a managed array, freeing the block after the copy; with Pack:=1 the result has no
    ''' padding.
    ''' </summary>
    Private Function ConvertStructToByte(Of wType)(ByVal wStruct As wType) As Byte()
        Dim bytes() As Byte
        Dim length As Int32 = Marshal.SizeOf(wStruct)
        Dim ptr As IntPtr = Marshal.AllocHGlobal(length)

        Marshal.StructureToPtr(wStruct, ptr, False)
        ReDim bytes(length - 1)
        Marshal.Copy(ptr, bytes, 0, length)
        Marshal.FreeHGlobal(ptr)

        ConvertStructToByte = bytes
    End Function

#End Region
End Class
