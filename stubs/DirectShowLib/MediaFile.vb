' Stand-in for the DirectShow file source and AVI splitter: reads an uncompressed AVI file (RIFF 'AVI ',
' a 'vids' stream of 24-bit BI_RGB frames and an optional 'auds' PCM stream), or a still picture
' (.bmp, .jpg, .png, .gif) as a one-frame video of one second per frame and duration 0.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace DirectShowLib

    Friend Class MediaFile

        Friend Class Chunk
            Public Offset As Long
            Public Size As Integer
        End Class

        Public FileName As String
        Public HasVideo As Boolean
        Public Width As Integer
        Public Height As Integer
        Public TopDown As Boolean
        Public AvgTimePerFrame As Long
        Public Still As Boolean
        Public VideoChunks As New List(Of Chunk)
        Private StillFrame As Byte()

        Public HasAudio As Boolean
        Public AudioFormat As WaveFormatEx
        Public AudioChunks As New List(Of Chunk)
        Public AudioBytes As Long

        Public ReadOnly Property FrameSize() As Integer
            Get
                Return Stride * Height
            End Get
        End Property

        Public ReadOnly Property Stride() As Integer
            Get
                ' DIB rows are padded to 4 bytes.
                Return (Width * 3 + 3) And Not 3
            End Get
        End Property

        ''' <summary>
        ''' Length in 100 ns units of the longest stream; 0 for a still picture with no sound.
        ''' </summary>
        Public ReadOnly Property Duration() As Long
            Get
                Dim d As Long = 0
                If HasVideo AndAlso Not Still Then d = VideoChunks.Count * AvgTimePerFrame
                If HasAudio AndAlso AudioFormat.nAvgBytesPerSec > 0 Then
                    d = Math.Max(d, CLng(AudioBytes * 10000000.0 / AudioFormat.nAvgBytesPerSec))
                End If
                Return d
            End Get
        End Property

        ''' <summary>
        ''' Opens the file; returns 0 or the failing HRESULT.
        ''' </summary>
        Public Function Open(ByVal wFile As String) As Integer
            FileName = wFile
            If wFile Is Nothing OrElse Not File.Exists(wFile) Then Return ErrorCodes.FILE_NOT_FOUND
            Try
                Using fs As New FileStream(wFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Dim br As New BinaryReader(fs)
                    If fs.Length >= 12 AndAlso FourCC(br) = "RIFF" Then
                        br.ReadInt32()
                        ' A RIFF file of any other form, such as a WAVE file, is refused here,
                        ' whereas DirectShow plays WAV files through its WAVE parser filter.
                        If FourCC(br) <> "AVI " Then Return ErrorCodes.VFW_E_UNKNOWN_FILE_TYPE
                        ReadChunks(br, 12, fs.Length, New List(Of StreamHeader))
                    Else
                        Select Case Path.GetExtension(wFile).ToLowerInvariant
                            Case ".bmp", ".jpg", ".jpeg", ".png", ".gif"
                                fs.Close()
                                LoadStill(wFile)
                            Case Else
                                Return ErrorCodes.VFW_E_UNKNOWN_FILE_TYPE
                        End Select
                    End If
                End Using
            Catch ex As Exception
                Return ErrorCodes.VFW_E_UNKNOWN_FILE_TYPE
            End Try
            If Not HasVideo AndAlso Not HasAudio Then Return ErrorCodes.VFW_E_UNSUPPORTED_STREAM
            Return 0
        End Function

        Private Class StreamHeader
            Public Type As String
            Public Scale As Integer
            Public Rate As Integer
            Public Usable As Boolean
        End Class

        Private Shared Function FourCC(ByVal br As BinaryReader) As String
            Return System.Text.Encoding.ASCII.GetString(br.ReadBytes(4))
        End Function

        ''' <summary>
        ''' Walks the chunks between start and finish; LIST chunks hdrl, strl, movi and rec are
        ''' entered, the others are read or skipped. Chunks are padded to an even size.
        ''' </summary>
        Private Sub ReadChunks(ByVal br As BinaryReader, ByVal start As Long, ByVal finish As Long, ByVal streams As List(Of StreamHeader))
            Dim pos As Long = start
            ' Only the first RIFF chunk is entered. An OpenDML extension chunk (RIFF 'AVIX') that
            ' follows it at the top level is skipped, whereas the DirectShow AVI splitter reads
            ' AVI 2.0 files beyond that first chunk.
            While pos + 8 <= finish
                br.BaseStream.Position = pos
                Dim id As String = FourCC(br)
                Dim size As Integer = br.ReadInt32()
                Dim dataPos As Long = pos + 8
                If id = "LIST" Then
                    Dim listType As String = FourCC(br)
                    If listType = "hdrl" OrElse listType = "strl" OrElse listType = "movi" OrElse listType = "rec " Then
                        ReadChunks(br, dataPos + 4, Math.Min(dataPos + size, finish), streams)
                    End If
                ElseIf id = "strh" Then
                    Dim sh As New StreamHeader
                    sh.Type = FourCC(br)
                    br.BaseStream.Position = dataPos + 20
                    sh.Scale = br.ReadInt32()
                    sh.Rate = br.ReadInt32()
                    streams.Add(sh)
                ElseIf id = "strf" AndAlso streams.Count > 0 Then
                    ReadFormat(br, streams(streams.Count - 1), size)
                ElseIf id.Length = 4 AndAlso Char.IsDigit(id(0)) AndAlso Char.IsDigit(id(1)) Then
                    Dim n As Integer = CInt(id.Substring(0, 2))
                    If n < streams.Count AndAlso streams(n).Usable Then
                        Dim c As New Chunk
                        c.Offset = dataPos
                        c.Size = size
                        If streams(n).Type = "vids" Then
                            VideoChunks.Add(c)
                        ElseIf streams(n).Type = "auds" Then
                            AudioChunks.Add(c)
                            AudioBytes += size
                        End If
                    End If
                End If
                pos = dataPos + size + (size And 1)
            End While
        End Sub

        Private Sub ReadFormat(ByVal br As BinaryReader, ByVal sh As StreamHeader, ByVal size As Integer)
            ' Only the first usable video stream and the first PCM audio stream are kept. Later
            ' streams stay unusable and their chunks are dropped, whereas the DirectShow AVI
            ' splitter gives each stream its own output pin.
            If sh.Type = "vids" AndAlso Not HasVideo AndAlso size >= 40 Then
                br.ReadInt32()
                Dim w As Integer = br.ReadInt32()
                Dim h As Integer = br.ReadInt32()
                br.ReadInt16()
                Dim bits As Short = br.ReadInt16()
                Dim compression As Integer = br.ReadInt32()
                If bits = 24 AndAlso compression = 0 Then
                    Width = w
                    Height = Math.Abs(h)
                    TopDown = h < 0
                    If sh.Rate > 0 Then AvgTimePerFrame = CLng(sh.Scale * 10000000.0 / sh.Rate)
                    HasVideo = True
                    sh.Usable = True
                End If
            ElseIf sh.Type = "auds" AndAlso Not HasAudio AndAlso size >= 16 Then
                Dim wf As New WaveFormatEx
                wf.wFormatTag = br.ReadInt16()
                wf.nChannels = br.ReadInt16()
                wf.nSamplesPerSec = br.ReadInt32()
                wf.nAvgBytesPerSec = br.ReadInt32()
                wf.nBlockAlign = br.ReadInt16()
                wf.wBitsPerSample = br.ReadInt16()
                If wf.wFormatTag = 1 Then
                    AudioFormat = wf
                    HasAudio = True
                    sh.Usable = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Turns the picture into one bottom-up RGB24 frame.
        ''' </summary>
        Private Sub LoadStill(ByVal wFile As String)
            Using src As New Bitmap(wFile)
                Using bmp As New Bitmap(src.Width, src.Height, PixelFormat.Format24bppRgb)
                    Using g As Graphics = Graphics.FromImage(bmp)
                        g.DrawImage(src, 0, 0, src.Width, src.Height)
                    End Using
                    Width = bmp.Width
                    Height = bmp.Height
                    StillFrame = New Byte(FrameSize - 1) {}
                    Dim data As BitmapData = bmp.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
                    For y As Integer = 0 To Height - 1
                        Marshal.Copy(New IntPtr(data.Scan0.ToInt64 + CLng(y) * data.Stride), StillFrame, (Height - 1 - y) * Stride, Width * 3)
                    Next
                    bmp.UnlockBits(data)
                End Using
            End Using
            Still = True
            AvgTimePerFrame = 10000000
            HasVideo = True
            VideoChunks.Add(New Chunk)
        End Sub

        ''' <summary>
        ''' Reads the bytes of one chunk (the still frame for a picture).
        ''' </summary>
        Public Function ReadChunk(ByVal fs As Stream, ByVal c As Chunk) As Byte()
            If Still Then Return StillFrame
            Dim data(c.Size - 1) As Byte
            fs.Position = c.Offset
            Dim read As Integer = 0
            While read < c.Size
                Dim n As Integer = fs.Read(data, read, c.Size - read)
                If n <= 0 Then Exit While
                read += n
            End While
            Return data
        End Function

        Public Function CreateVideoFormat() As VideoInfoHeader
            Dim vih As New VideoInfoHeader
            vih.SrcRect.right = Width
            vih.SrcRect.bottom = Height
            vih.TargetRect = vih.SrcRect
            vih.AvgTimePerFrame = AvgTimePerFrame
            If AvgTimePerFrame > 0 Then vih.BitRate = CInt(Math.Min(Integer.MaxValue, FrameSize * 8.0 * 10000000.0 / AvgTimePerFrame))
            vih.BmiHeader.Size = 40
            vih.BmiHeader.Width = Width
            vih.BmiHeader.Height = If(TopDown, -Height, Height)
            vih.BmiHeader.Planes = 1
            vih.BmiHeader.BitCount = 24
            vih.BmiHeader.ImageSize = FrameSize
            Return vih
        End Function

    End Class

End Namespace
