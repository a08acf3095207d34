' Builds a compact loudness envelope of an audio file through Bass, where each slot holds the mean
' absolute sample level of one channel over a RatioMS-millisecond window, scaled to a UShort.
' GenerateSnapshotFromFile fills Data and data_Ubound. SaveDataArray and LoadDataArray store that
' array in a binary file that begins with Header. SaveObjectData hands the object to Util for
' serialization. The default SafeData property reads Data with a bounds check against data_Ubound,
' so every method that replaces Data also updates data_Ubound.
Imports AudioEngine
Imports AudioEngine.Bass
Imports System.IO
Imports System.Xml.Serialization

Public Class WaveSnapshot
    Const Header As String = "SNAP01"
    Dim Data() As UShort


    Public Channels As Integer
    Private data_Ubound As Integer
    Public FileSampleRate As Integer
    Public FilePath As String
    Public FileLastWriteTICKS As Long
    Public RatioMS As Double = 5
    <XmlIgnore()> _
    Public SnapshotPath As String

    Public Function GenerateSnapshotFromFile(ByVal FilePath As String) As Boolean
        Me.FileLastWriteTICKS = IO.File.GetLastWriteTime(FilePath).Ticks
        Dim streamHandle As Integer = Bass.BASS_StreamCreateFileEX(0, FilePath, 0, 0, &H200000 Or &H20000 Or &H100)
        ' If the stream cannot be opened for any reason other than the not-initialized code, Data
        ' becomes 101 zero slots so SafeData still returns zeros, and the caller gets False.
        If streamHandle = 0 Then
            Dim errorCode = Bass.BASS_ErrorGetCode
            If errorCode = 8 Then
                Throw New Exception("WaveSnapshot::GenerateSnapshotFromFile - Bass not initialized")
            Else
                ReDim Data(100)
                data_Ubound = 100
                Return False
            End If
        End If

        Dim count As Integer
        Dim info As New BASS_CHANNELINFO
        Bass.BASS_ChannelGetInfo(streamHandle, info)
        Me.FileSampleRate = info.freq
        Me.FilePath = FilePath
        Me.Channels = info.chans
        ' This is the count of interleaved values per window: at 44100 Hz, 5 ms and stereo,
        ' Int(44.1*5)=220, times 2 gives 440.
        Dim samples_per_snapshot As Integer = Int(info.freq / 1000 * Me.RatioMS) * Channels
        Dim len As Long = Bass.BASS_ChannelGetLength(streamHandle, 0)
        ReDim Me.Data(((len \ samples_per_snapshot) * Channels \ 4 + Channels))

        Dim data_AvgD(Me.Data.Count) As Double

        Dim buffer(samples_per_snapshot) As Single
        Dim dataIndex As Integer = 0
        Dim readCount As Integer
        Do
            If dataIndex >= Me.Data.Count Then Exit Do
            Dim pos = Bass.BASS_ChannelGetPosition(streamHandle, 0)
            Dim seconds As Double = Bass.BASS_ChannelBytes2Seconds(streamHandle, pos)
            ' The slot comes from the stream's time position, not from a loop counter: at 0.5 s
            ' with 5 ms windows and 2 channels, the index is 100*2=200.
            dataIndex = (seconds * 1000 / RatioMS) * Channels

            ' Bass returns a byte count, and each Single is 4 bytes, so readCount is the last
            ' valid buffer index. The loop ends once no more data is read.
            readCount = Bass.BASS_ChannelGetData(streamHandle, buffer, samples_per_snapshot * 4) \ 4 - 1
            If readCount > 0 Then
                If Channels = 1 Then
                    Dim avgR As Double = 0
                    For count = 0 To readCount
                        avgR += Math.Abs(buffer(count))
                    Next
                    avgR /= count

                    data_AvgD(dataIndex) = avgR
                ElseIf Channels = 2 Then
                    ' Clearing the low bit makes the index even, so the first value of each pair
                    ' goes to the even slot and the second to the following odd slot.
                    dataIndex = dataIndex And &H3FFFFFFE
                    ' This skips windows whose pair of slots would fall past the end of the
                    ' accumulator.
                    If dataIndex < data_AvgD.Count - 1 Then
                        Dim avgR As Double = 0
                        Dim avgL As Double = 0
                        For count = 0 To readCount Step 2
                            avgR += Math.Abs(buffer(count))
                            avgL += Math.Abs(buffer(count + 1))
                        Next
                        avgR /= count / 2
                        avgL /= count / 2

                        data_AvgD(dataIndex) = avgR
                        data_AvgD(dataIndex + 1) = avgL
                    End If
                Else
                    Throw New Exception("WaveSnapshot::GenerateSnapshotFromFile - " & vbCrLf & "Invalid channel number")
                End If
            End If
        Loop While readCount > 0

        For count = 0 To Me.Data.GetUpperBound(0)
            If data_AvgD(count) = 0 Then
                Me.Data(count) = 0
            Else
                ' The scaling maps an average of 0.1 to Int(16383.75)=16383. Averages of 0.4 or
                ' more reach 65535 and are clamped.
                Dim value As Double = Int(data_AvgD(count) * 65535 * 2.5)
                If value > 0 Then
                    If value < 65535 Then
                        Me.Data(count) = Int(value)
                    Else
                        Me.Data(count) = 65535
                    End If
                End If
            End If
        Next

        Me.data_Ubound = Me.Data.GetUpperBound(0)
        Bass.BASS_StreamFree(streamHandle)
        Return True
    End Function

    Default Overridable ReadOnly Property SafeData(ByVal Index As Integer) As UShort
        Get
            If Index < 0 Then Return 0
            If Index > Me.data_Ubound Then Return 0
            Return Me.Data(Index)
        End Get
    End Property

    ''' <summary>
    ''' Opening in Output mode and closing at once empties any existing file before the binary
    ''' write.
    ''' </summary>
    Public Function SaveDataArray(ByVal filePath As String) As Boolean
        Dim fNum = FreeFile()
        FileOpen(fNum, filePath, OpenMode.Output)
        FileClose(fNum)

        FileOpen(fNum, filePath, OpenMode.Binary, OpenAccess.Write)

        ' The layout is the Header text, then the upper bound as an Integer, then the values.
        FilePut(fNum, Header)
        Dim len As Integer = Me.Data.GetUpperBound(0)
        FilePut(fNum, len)
        Dim tempData(Me.Data.GetUpperBound(0)) As Short
        ' BlockCopy reinterprets the raw bytes as Short, so 65535 is stored as -1.
        Buffer.BlockCopy(Me.Data, 0, tempData, 0, Me.Data.Count * 2)
        FilePut(fNum, tempData)
        FileClose(fNum)
        Return True
    End Function

    ''' <summary>
    ''' Returns False on a header mismatch or on any exception. On success, Data and data_Ubound
    ''' hold the stored values.
    ''' </summary>
    Public Function LoadDataArray(ByVal filePath As String) As Boolean
        Dim len As Integer
        Try
            Dim fNum = FreeFile()
            FileOpen(fNum, filePath, OpenMode.Binary, OpenAccess.Read)

            ' Seeding str with Header makes FileGet read the same number of characters back for
            ' the comparison.
            Dim str As String = Header
            FileGet(fNum, str)
            If str <> Header Then
                FileClose(fNum)
                Return False
            End If

            FileGet(fNum, len)
            ReDim Me.Data(len)
            Dim tempData(len) As Short
            FileGet(fNum, tempData)
            Me.data_Ubound = len
            Buffer.BlockCopy(tempData, 0, Data, 0, Me.Data.Count * 2)
            FileClose(fNum)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    Public Function SaveObjectData(ByVal filePath As String) As Boolean
        Return Util.SerializeOBJ_ToFile(filePath, Me)
    End Function

End Class
