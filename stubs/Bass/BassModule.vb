' Stand-in for bass.dll, the BASS audio library, as the module AudioEngine.Bass.BassModule that
' AudioEngine and Main call. Only the called members exist. File streams decode WAV files
' into float or 16-bit samples for real (NAudio reads the file); push streams queue the bytes put
' into them and hand them back on ChannelGetData. The sound card itself is not rebuilt: see
' BassDevice.vb for the stand-in device that plays at the real rate and records silence.
Imports System.Runtime.InteropServices
Imports NAudio.Wave

Namespace AudioEngine.Bass

    Partial Public Module BassModule

#Region "Types"
        ''' <summary>Error codes the engine names when it reports a device error.</summary>
        Public Enum BASSErrors
            BASS_ERROR_UNKNOWN = -1
            BASS_ERROR_MEM = 1
            BASS_ERROR_DRIVER = 3
            BASS_ERROR_FORMAT = 6
            BASS_ERROR_ALREADY = 14
            BASS_ERROR_NO3D = 21
            BASS_ERROR_DEVICE = 23
            BASS_ERROR_DX = 39
        End Enum

        ''' <summary>Error codes of file, handle and position errors.</summary>
        Public Enum Error_Enum
            BASS_OK = 0
            BASS_ERROR_FILEOPEN = 2
            BASS_ERROR_HANDLE = 5
            BASS_ERROR_FORMAT = 6
            BASS_ERROR_POSITION = 7
            BASS_ERROR_INIT = 8
            BASS_ERROR_ALREADY = 14
            BASS_ERROR_ILLPARAM = 20
            BASS_ERROR_DEVICE = 23
            BASS_ERROR_CREATE = 33
            BASS_ERROR_NOTAVAIL = 37
            BASS_ERROR_DECODE = 38
            BASS_ERROR_FILEFORM = 41
            BASS_ERROR_CODEC = 44
            BASS_ERROR_ENDED = 45
        End Enum

        Public Enum BASS_ConfigValue
            BASS_CONFIG_BUFFER = 0
            BASS_CONFIG_UPDATEPERIOD = 1
        End Enum

        Public Enum LengthScale_ENUM
            BASS_POS_BYTE = 0
        End Enum

        Public Enum global_Attributes_ENUM
            BASS_ATTRIB_VOL = 2
        End Enum

        Public Structure BASS_DEVICEINFO
            ''' <summary>ANSI text of the device name.</summary>
            Public name As IntPtr
        End Structure

        Public Structure BASS_INFO
            ''' <summary>Smallest buffer length in ms that plays without breaks.</summary>
            Public minbuf As Integer
            ''' <summary>Delay in ms from queueing data until it is heard.</summary>
            Public latency As Integer
        End Structure

        Public Structure BASS_CHANNELINFO
            Public freq As Integer
            Public chans As Integer
        End Structure
#End Region

        Friend Const BASS_SAMPLE_FLOAT As Integer = &H100
        Friend Const BASS_STREAM_DECODE As Integer = &H200000
        Friend Const STREAMPROC_PUSH As Integer = -1

        <ThreadStatic()> Private LastError As Integer
        Private ReadOnly HandleLock As New Object
        Private ReadOnly ChannelsByHandle As New Dictionary(Of Integer, BassChannel)
        Private NextHandle As Integer = &H10000
        Private ReadOnly Config As New Dictionary(Of Integer, Integer) From {{BASS_ConfigValue.BASS_CONFIG_BUFFER, 500}, {BASS_ConfigValue.BASS_CONFIG_UPDATEPERIOD, 100}}

        Friend Sub SetError(ByVal code As Integer)
            LastError = code
        End Sub

        ''' <summary>Sets the error code and returns 0, the failure value of most functions.</summary>
        Friend Function Fail(ByVal code As Integer) As Integer
            LastError = code
            Return 0
        End Function

        Friend Function GetChannel(ByVal handle As Integer) As BassChannel
            Dim ch As BassChannel = Nothing
            SyncLock HandleLock
                If Not ChannelsByHandle.TryGetValue(handle, ch) Then
                    SetError(Error_Enum.BASS_ERROR_HANDLE)
                    Return Nothing
                End If
            End SyncLock
            SetError(Error_Enum.BASS_OK)
            Return ch
        End Function

        Friend Function AddChannel(ByVal ch As BassChannel) As Integer
            SyncLock HandleLock
                NextHandle += 1
                ch.Handle = NextHandle
                ChannelsByHandle.Add(ch.Handle, ch)
            End SyncLock
            SetError(Error_Enum.BASS_OK)
            Return ch.Handle
        End Function

        Friend Function RemoveChannel(ByVal handle As Integer) As Boolean
            Dim ch As BassChannel = Nothing
            SyncLock HandleLock
                If Not ChannelsByHandle.TryGetValue(handle, ch) Then Return False
                ChannelsByHandle.Remove(handle)
            End SyncLock
            ch.Free()
            Return True
        End Function

        ''' <summary>Frees every channel that was created on the given output or record device.</summary>
        Private Sub RemoveDeviceChannels(ByVal device As Integer, ByVal record As Boolean)
            Dim list As New List(Of Integer)
            SyncLock HandleLock
                For Each ch As BassChannel In ChannelsByHandle.Values
                    If ch.Device = device AndAlso (TypeOf ch Is RecordChannel) = record Then list.Add(ch.Handle)
                Next
            End SyncLock
            For Each h As Integer In list
                RemoveChannel(h)
            Next
        End Sub

#Region "Device"
        Public Function BASS_ErrorGetCode() As Integer
            Return LastError
        End Function

        ''' <summary>
        ''' The freq, flags, win and clsid arguments are ignored here, while BASS uses freq as the
        ''' output sample rate and flags for its device options.
        ''' </summary>
        Public Function BASS_Init(ByVal device As Integer, ByVal freq As Integer, ByVal flags As Integer, ByVal win As IntPtr, ByVal clsid As Integer) As Integer
            If device = -1 Then device = BassDevice.DefaultOutput
            If Not BassDevice.IsOutputDevice(device) Then Return Fail(Error_Enum.BASS_ERROR_DEVICE)
            If Not BassDevice.InitOutput(device) Then Return Fail(Error_Enum.BASS_ERROR_ALREADY)
            SetError(Error_Enum.BASS_OK)
            Return 1
        End Function

        Public Function BASS_Free() As Integer
            Dim device As Integer = BassDevice.CurrentOutput
            If Not BassDevice.IsOutputInitialized(device) Then Return Fail(Error_Enum.BASS_ERROR_INIT)
            RemoveDeviceChannels(device, False)
            BassDevice.FreeOutput(device)
            SetError(Error_Enum.BASS_OK)
            Return 1
        End Function

        Public Function BASS_SetDevice(ByVal device As Integer) As Integer
            If Not BassDevice.IsOutputInitialized(device) Then Return Fail(Error_Enum.BASS_ERROR_INIT)
            BassDevice.CurrentOutput = device
            SetError(Error_Enum.BASS_OK)
            Return 1
        End Function

        Public Function BASS_GetDevice() As Integer
            If Not BassDevice.IsOutputInitialized(BassDevice.CurrentOutput) Then
                SetError(Error_Enum.BASS_ERROR_INIT)
                Return -1
            End If
            SetError(Error_Enum.BASS_OK)
            Return BassDevice.CurrentOutput
        End Function

        Public Function BASS_GetDeviceInfo(ByVal device As Integer, ByRef info As BASS_DEVICEINFO) As Integer
            If Not BassDevice.IsOutputDevice(device) Then Return Fail(Error_Enum.BASS_ERROR_DEVICE)
            info.name = BassDevice.OutputName(device)
            SetError(Error_Enum.BASS_OK)
            Return 1
        End Function

        Public Function BASS_GetInfo(ByRef info As BASS_INFO) As Integer
            If Not BassDevice.IsOutputInitialized(BassDevice.CurrentOutput) Then Return Fail(Error_Enum.BASS_ERROR_INIT)
            info.minbuf = BassDevice.PeriodMS * 2
            info.latency = BassDevice.PeriodMS
            SetError(Error_Enum.BASS_OK)
            Return 1
        End Function

        ''' <summary>
        ''' Any option number is stored and no value is clamped. BASS instead rejects an unknown
        ''' option with BASS_ERROR_ILLPARAM and keeps each value within that option's range.
        ''' </summary>
        Public Function BASS_SetConfig(ByVal [option] As Integer, ByVal value As Integer) As Integer
            SyncLock Config
                Config([option]) = value
            End SyncLock
            SetError(Error_Enum.BASS_OK)
            Return 1
        End Function

        Public Function BASS_GetConfig(ByVal [option] As Integer) As Integer
            SyncLock Config
                If Config.ContainsKey([option]) Then
                    SetError(Error_Enum.BASS_OK)
                    Return Config([option])
                End If
            End SyncLock
            SetError(Error_Enum.BASS_ERROR_ILLPARAM)
            Return -1
        End Function
#End Region

#Region "Recording"
        Public Function BASS_RecordGetDeviceInfo(ByVal device As Integer, ByRef info As BASS_DEVICEINFO) As Integer
            If Not BassDevice.IsInputDevice(device) Then Return Fail(Error_Enum.BASS_ERROR_DEVICE)
            info.name = BassDevice.InputName(device)
            SetError(Error_Enum.BASS_OK)
            Return 1
        End Function

        Public Function BASS_RecordInit(ByVal device As Integer) As Integer
            ' A device of -1 becomes device 0 in this stub, whereas BASS takes -1 to mean the
            ' system's default recording device.
            If device = -1 Then device = 0
            If Not BassDevice.IsInputDevice(device) Then Return Fail(Error_Enum.BASS_ERROR_DEVICE)
            If Not BassDevice.InitInput(device) Then Return Fail(Error_Enum.BASS_ERROR_ALREADY)
            SetError(Error_Enum.BASS_OK)
            Return 1
        End Function

        Public Function BASS_RecordSetDevice(ByVal device As Integer) As Integer
            If Not BassDevice.IsInputInitialized(device) Then Return Fail(Error_Enum.BASS_ERROR_INIT)
            BassDevice.CurrentInput = device
            SetError(Error_Enum.BASS_OK)
            Return 1
        End Function

        Public Function BASS_RecordFree() As Integer
            Dim device As Integer = BassDevice.CurrentInput
            If Not BassDevice.IsInputInitialized(device) Then Return Fail(Error_Enum.BASS_ERROR_INIT)
            RemoveDeviceChannels(device, True)
            BassDevice.FreeInput(device)
            SetError(Error_Enum.BASS_OK)
            Return 1
        End Function

        ''' <summary>Starts recording at once; the proc argument (a callback) is not used by any caller.</summary>
        Public Function BASS_RecordStart(ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer, ByVal proc As Integer, ByVal user As Integer) As Integer
            If Not BassDevice.IsInputInitialized(BassDevice.CurrentInput) Then Return Fail(Error_Enum.BASS_ERROR_INIT)
            If freq <= 0 OrElse chans <= 0 Then Return Fail(Error_Enum.BASS_ERROR_FORMAT)
            Return AddChannel(New RecordChannel(BassDevice.CurrentInput, freq, chans, (flags And BASS_SAMPLE_FLOAT) <> 0))
        End Function
#End Region

#Region "Streams"
        ''' <summary>A push stream when proc is -1 (STREAMPROC_PUSH), the only kind the callers create.</summary>
        Public Function BASS_StreamCreate(ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer, ByVal proc As Integer, ByVal user As Integer) As Integer
            If Not BassDevice.IsOutputInitialized(BassDevice.CurrentOutput) Then Return Fail(Error_Enum.BASS_ERROR_INIT)
            If proc <> STREAMPROC_PUSH Then Return Fail(Error_Enum.BASS_ERROR_ILLPARAM)
            If freq <= 0 OrElse chans <= 0 Then Return Fail(Error_Enum.BASS_ERROR_FORMAT)
            Return AddChannel(New PushChannel(BassDevice.CurrentOutput, freq, chans, (flags And BASS_SAMPLE_FLOAT) <> 0, (flags And BASS_STREAM_DECODE) <> 0))
        End Function

        ''' <summary>Opens a WAV file as a decoding stream of float (BASS_SAMPLE_FLOAT) or 16-bit samples.</summary>
        Public Function BASS_StreamCreateFile(ByVal mem As Boolean, ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As Integer) As Integer
            ' The offset and length arguments are ignored, a memory source is refused, and only
            ' WAV files open, through NAudio. BASS starts reading at the offset, can open a file
            ' held in memory, and reads formats such as MP3 and OGG. Flags other than
            ' BASS_SAMPLE_FLOAT are not used.
            If Not BassDevice.IsOutputInitialized(BassDevice.CurrentOutput) Then Return Fail(Error_Enum.BASS_ERROR_INIT)
            If mem Then Return Fail(Error_Enum.BASS_ERROR_ILLPARAM)
            Dim reader As WaveFileReader
            Try
                reader = New WaveFileReader(file)
            Catch ex As IO.IOException
                Return Fail(Error_Enum.BASS_ERROR_FILEOPEN)
            Catch ex As UnauthorizedAccessException
                Return Fail(Error_Enum.BASS_ERROR_FILEOPEN)
            Catch ex As ArgumentException
                Return Fail(Error_Enum.BASS_ERROR_FILEOPEN)
            Catch ex As Exception
                Return Fail(Error_Enum.BASS_ERROR_FILEFORM)
            End Try
            Dim ch As FileChannel
            Try
                ch = New FileChannel(BassDevice.CurrentOutput, reader, (flags And BASS_SAMPLE_FLOAT) <> 0)
            Catch ex As Exception
                reader.Dispose()
                Return Fail(Error_Enum.BASS_ERROR_CODEC)
            End Try
            Return AddChannel(ch)
        End Function

        Public Function BASS_StreamCreateFileEX(ByVal mem As Boolean, ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As Integer) As Integer
            Return BASS_StreamCreateFile(mem, file, offset, length, flags)
        End Function

        Public Function BASS_StreamFree(ByVal handle As Integer) As Integer
            If Not RemoveChannel(handle) Then Return Fail(Error_Enum.BASS_ERROR_HANDLE)
            SetError(Error_Enum.BASS_OK)
            Return 1
        End Function

        ''' <summary>Queues length bytes on a push stream; returns the bytes queued (0 length only asks).</summary>
        Public Function BASS_StreamPutData(ByVal handle As Integer, ByVal buffer As IntPtr, ByVal length As Integer) As Integer
            ' Length is taken as a plain byte count. BASS also accepts the BASS_STREAMPROC_END
            ' flag combined into the length, and this stub does not separate that flag.
            Dim ch As PushChannel = TryCast(GetChannel(handle), PushChannel)
            If ch Is Nothing Then SetError(Error_Enum.BASS_ERROR_HANDLE) : Return -1
            Dim data(Math.Max(length, 0) - 1) As Byte
            If length > 0 Then Marshal.Copy(buffer, data, 0, length)
            Return ch.Put(data, length)
        End Function

        Public Function BASS_StreamPutData(ByVal handle As Integer, ByVal buffer As Single(), ByVal length As Integer) As Integer
            Dim ch As PushChannel = TryCast(GetChannel(handle), PushChannel)
            If ch Is Nothing Then SetError(Error_Enum.BASS_ERROR_HANDLE) : Return -1
            Dim data(Math.Max(length, 0) - 1) As Byte
            If length > 0 Then System.Buffer.BlockCopy(buffer, 0, data, 0, length)
            Return ch.Put(data, length)
        End Function
#End Region

#Region "Channels"
        ''' <summary>
        ''' Reads up to length bytes of sample data into the buffer, and returns the bytes read, or -1
        ''' once a decoding stream has ended. A length of 0 returns the bytes waiting to be played or read.
        ''' </summary>
        Public Function BASS_ChannelGetData(ByVal handle As Integer, ByVal buffer As IntPtr, ByVal length As Integer) As Integer
            ' Length is used only as a byte count here. BASS reads flag bits such as
            ' BASS_DATA_FLOAT or the FFT requests from the length value, and this stub does not.
            Dim ch As BassChannel = GetChannel(handle)
            If ch Is Nothing Then Return -1
            If length = 0 Then Return ch.Available
            Dim data(length - 1) As Byte
            Dim n As Integer = ch.Read(data, length)
            If n > 0 Then Marshal.Copy(data, 0, buffer, n)
            Return n
        End Function

        Public Function BASS_ChannelGetData(ByVal handle As Integer, ByVal buffer As Single(), ByVal length As Integer) As Integer
            Dim ch As BassChannel = GetChannel(handle)
            If ch Is Nothing Then Return -1
            If length = 0 Then Return ch.Available
            length = Math.Min(length, buffer.Length * 4)
            Dim data(length - 1) As Byte
            Dim n As Integer = ch.Read(data, length)
            If n > 0 Then System.Buffer.BlockCopy(data, 0, buffer, 0, n)
            Return n
        End Function

        Public Function BASS_ChannelGetData(ByVal handle As Integer, ByVal buffer As Short(), ByVal length As Integer) As Integer
            Dim ch As BassChannel = GetChannel(handle)
            If ch Is Nothing Then Return -1
            If length = 0 Then Return ch.Available
            length = Math.Min(length, buffer.Length * 2)
            Dim data(length - 1) As Byte
            Dim n As Integer = ch.Read(data, length)
            If n > 0 Then System.Buffer.BlockCopy(data, 0, buffer, 0, n)
            Return n
        End Function

        Public Function BASS_ChannelGetInfo(ByVal handle As Integer, ByRef info As BASS_CHANNELINFO) As Integer
            Dim ch As BassChannel = GetChannel(handle)
            If ch Is Nothing Then Return 0
            info.freq = ch.Freq
            info.chans = ch.Chans
            Return 1
        End Function

        Public Function BASS_ChannelGetLength(ByVal handle As Integer, ByVal mode As Integer) As Long
            ' The mode argument is ignored, so positions are always in bytes. BASS also supports
            ' other position modes, such as music orders.
            Dim ch As BassChannel = GetChannel(handle)
            If ch Is Nothing Then Return -1
            If ch.Length < 0 Then SetError(Error_Enum.BASS_ERROR_NOTAVAIL)
            Return ch.Length
        End Function

        Public Function BASS_ChannelGetPosition(ByVal handle As Integer, ByVal mode As Integer) As Long
            Dim ch As BassChannel = GetChannel(handle)
            If ch Is Nothing Then Return -1
            Return ch.Position
        End Function

        Public Function BASS_ChannelSetPosition(ByVal handle As Integer, ByVal pos As Long, ByVal mode As Integer) As Integer
            Dim ch As BassChannel = GetChannel(handle)
            If ch Is Nothing Then Return 0
            If Not ch.Seek(pos) Then Return Fail(Error_Enum.BASS_ERROR_POSITION)
            Return 1
        End Function

        Public Function BASS_ChannelBytes2Seconds(ByVal handle As Integer, ByVal pos As Long) As Double
            Dim ch As BassChannel = GetChannel(handle)
            If ch Is Nothing OrElse pos < 0 Then Return -1
            Return pos / CDbl(ch.Freq * ch.FrameBytes)
        End Function

        Public Function BASS_ChannelBytes2Seconds64(ByVal handle As Integer, ByVal pos As Long) As Double
            Return BASS_ChannelBytes2Seconds(handle, pos)
        End Function

        ''' <summary>The volume is kept; as with the library, it does not change what a decoding channel returns.</summary>
        Public Function BASS_ChannelSetAttribute(ByVal handle As Integer, ByVal attrib As Integer, ByVal value As Single) As Integer
            Dim ch As BassChannel = GetChannel(handle)
            If ch Is Nothing Then Return 0
            If attrib <> global_Attributes_ENUM.BASS_ATTRIB_VOL Then Return Fail(Error_Enum.BASS_ERROR_ILLPARAM)
            ch.Volume = value
            Return 1
        End Function

        Public Function BASS_ChannelPlay(ByVal handle As Integer, ByVal restart As Integer) As Integer
            ' The restart argument is ignored. A file stream is refused with BASS_ERROR_DECODE
            ' even when it was opened without BASS_STREAM_DECODE, whereas BASS would play it.
            Dim ch As BassChannel = GetChannel(handle)
            If ch Is Nothing Then Return 0
            If TypeOf ch Is RecordChannel Then Return 1
            Dim push As PushChannel = TryCast(ch, PushChannel)
            If push Is Nothing OrElse push.Decode Then Return Fail(Error_Enum.BASS_ERROR_DECODE)
            BassDevice.Play(push)
            Return 1
        End Function

        Public Function BASS_ChannelPause(ByVal handle As Integer) As Integer
            ' A recording channel cannot be paused here. The call returns 0, and the error code
            ' stays BASS_OK because GetChannel has already set it. BASS, by contrast, pauses
            ' recording channels.
            Dim ch As PushChannel = TryCast(GetChannel(handle), PushChannel)
            If ch Is Nothing Then Return 0
            BassDevice.Halt(ch)
            Return 1
        End Function

        ''' <summary>Stops playing and clears the queue; a recording channel is stopped and freed.</summary>
        Public Function BASS_ChannelStop(ByVal handle As Integer) As Integer
            Dim ch As BassChannel = GetChannel(handle)
            If ch Is Nothing Then Return 0
            If TypeOf ch Is RecordChannel Then
                RemoveChannel(handle)
            ElseIf TypeOf ch Is PushChannel Then
                BassDevice.Halt(DirectCast(ch, PushChannel))
                DirectCast(ch, PushChannel).Clear()
            End If
            Return 1
        End Function

        ''' <summary>While locked, the device does not take data from the channel.</summary>
        Public Function BASS_ChannelLock(ByVal handle As Integer, ByVal lock As Integer) As Integer
            Dim ch As BassChannel = GetChannel(handle)
            If ch Is Nothing Then Return 0
            If lock <> 0 Then
                Threading.Monitor.Enter(ch.SyncRoot)
            ElseIf Threading.Monitor.IsEntered(ch.SyncRoot) Then
                Threading.Monitor.Exit(ch.SyncRoot)
            End If
            Return 1
        End Function
#End Region

    End Module

End Namespace
