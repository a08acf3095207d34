' Stand-in for DirectShowLib.DES (DirectShow Editing Services): the media detector, which reports the
' streams of a file as the file source of MediaFile.vb reads them (video first, then sound).
Imports System.Runtime.InteropServices

Namespace DirectShowLib.DES

    Public Interface IMediaDet
        Function get_OutputStreams(ByRef pVal As Integer) As Integer
        Function get_CurrentStream(ByRef pVal As Integer) As Integer
        Function put_CurrentStream(ByVal newVal As Integer) As Integer
        Function get_StreamType(ByRef pVal As Guid) As Integer
        Function get_StreamLength(ByRef pVal As Double) As Integer
        Function put_Filename(ByVal newVal As String) As Integer
        Function get_StreamMediaType(ByVal pVal As AMMediaType) As Integer
    End Interface

    Public Class MediaDet
        Implements IMediaDet

        Private Media As MediaFile
        Private Streams As New List(Of PinType)
        Private Current As Integer

        Public Function put_Filename(ByVal newVal As String) As Integer Implements IMediaDet.put_Filename
            Dim m As New MediaFile
            Dim hr As Integer = m.Open(newVal)
            If hr <> 0 Then Return hr
            Media = m
            Streams.Clear()
            Current = 0
            ' Video is always reported decoded, as RGB24 with a VideoInfo block, and sound as PCM
            ' with WaveEx. The DirectShow media detector gives each stream's type as the file
            ' stores it, which may be compressed.
            If m.HasVideo Then Streams.Add(New PinType(MediaType.Video, MediaSubType.RGB24, FormatType.VideoInfo, m.CreateVideoFormat()))
            If m.HasAudio Then Streams.Add(New PinType(MediaType.Audio, MediaSubType.PCM, FormatType.WaveEx, m.AudioFormat))
            Return 0
        End Function

        Public Function get_OutputStreams(ByRef pVal As Integer) As Integer Implements IMediaDet.get_OutputStreams
            pVal = Streams.Count
            Return 0
        End Function

        Public Function get_CurrentStream(ByRef pVal As Integer) As Integer Implements IMediaDet.get_CurrentStream
            pVal = Current
            Return 0
        End Function

        Public Function put_CurrentStream(ByVal newVal As Integer) As Integer Implements IMediaDet.put_CurrentStream
            If newVal < 0 OrElse newVal >= Streams.Count Then Return ErrorCodes.E_INVALIDARG
            Current = newVal
            Return 0
        End Function

        Public Function get_StreamType(ByRef pVal As Guid) As Integer Implements IMediaDet.get_StreamType
            If Current >= Streams.Count Then Return ErrorCodes.E_INVALIDARG
            pVal = Streams(Current).Major
            Return 0
        End Function

        Public Function get_StreamMediaType(ByVal pVal As AMMediaType) As Integer Implements IMediaDet.get_StreamMediaType
            If Current >= Streams.Count Then Return ErrorCodes.E_INVALIDARG
            Streams(Current).Fill(pVal)
            Return 0
        End Function

        ''' <summary>
        ''' Length of the current stream in seconds.
        ''' </summary>
        Public Function get_StreamLength(ByRef pVal As Double) As Integer Implements IMediaDet.get_StreamLength
            If Current >= Streams.Count Then Return ErrorCodes.E_INVALIDARG
            If Streams(Current).Major = MediaType.Video Then
                pVal = If(Media.Still, 0, Media.VideoChunks.Count * Media.AvgTimePerFrame / 10000000.0)
            Else
                pVal = Media.AudioBytes / Media.AudioFormat.nAvgBytesPerSec
            End If
            Return 0
        End Function
    End Class

End Namespace
