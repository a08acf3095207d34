' Stand-in for WindowsMediaLib.Defs, the shared structures and GUIDs of the WindowsMediaLib interop
' library (Windows Media Format SDK) that VideoTools calls.
Imports System.Drawing
Imports System.Runtime.InteropServices

Namespace WindowsMediaLib.Defs

    Public NotInheritable Class MediaType
        Public Shared ReadOnly Video As New Guid("73646976-0000-0010-8000-00AA00389B71")
        Public Shared ReadOnly Audio As New Guid("73647561-0000-0010-8000-00AA00389B71")
    End Class

    Public NotInheritable Class MediaSubType
        Public Shared ReadOnly RGB24 As New Guid("e436eb7d-524f-11ce-9f53-0020af0ba770")
        Public Shared ReadOnly PCM As New Guid("00000001-0000-0010-8000-00AA00389B71")
    End Class

    Public NotInheritable Class FormatType
        Public Shared ReadOnly VideoInfo As New Guid("05589f80-c356-11ce-bf01-00aa0055595a")
        Public Shared ReadOnly WaveEx As New Guid("05589f81-c356-11ce-bf01-00aa0055595a")
    End Class

    ''' <summary>
    ''' A media type; formatPtr points to a VideoInfoHeader or WaveFormatEx block of formatSize bytes,
    ''' allocated with AllocCoTaskMem.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class AMMediaType
        Public majorType As Guid
        Public subType As Guid
        Public formatType As Guid
        Public formatSize As Integer
        Public formatPtr As IntPtr
    End Class

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure BitmapInfoHeader
        Public Size As Integer
        Public Width As Integer
        Public Height As Integer
        Public Planes As Short
        Public BitCount As Short
        Public Compression As Integer
        Public ImageSize As Integer
        Public XPelsPerMeter As Integer
        Public YPelsPerMeter As Integer
        Public ClrUsed As Integer
        Public ClrImportant As Integer
    End Structure

    ''' <summary>
    ''' VIDEOINFOHEADER; the rectangles start at 0,0, so their Width and Height are right and bottom.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class VideoInfoHeader
        Public SrcRect As Rectangle
        Public TargetRect As Rectangle
        Public BitRate As Integer
        Public BitErrorRate As Integer
        Public AvgTimePerFrame As Long
        Public BmiHeader As BitmapInfoHeader
    End Class

    <StructLayout(LayoutKind.Sequential, Pack:=2)> _
    Public Class WaveFormatEx
        Public wFormatTag As Short
        Public nChannels As Short
        Public nSamplesPerSec As Integer
        Public nAvgBytesPerSec As Integer
        Public nBlockAlign As Short
        Public wBitsPerSample As Short
        Public cbSize As Short
    End Class

End Namespace
