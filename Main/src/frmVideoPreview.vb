' Shows a video file in a DirectShow preview window that stays in step with the project's
' playback. LoadVideo builds a fresh filter graph, renders the file, and reroutes its audio into a
' null renderer so only the picture plays. It then checks that the file can be seeked and has a
' duration, sizes the child video window to the form and leaves the graph paused. StartPlayback,
' StopPlayback and Seek do nothing unless the last load succeeded (ValidFile). Closing raises
' Closing2 before the graph is released.
Imports System.Runtime.InteropServices
Imports DirectShowLib

Public Class frmVideoPreview
    ''' <summary>
    ''' All the interface fields are casts of this one graph object and are reassigned in
    ''' initFilterGraph, which must run before any of them is used.
    ''' </summary>
    Private fg As FilterGraph
    Private ifg2 As IFilterGraph2
    Private imc As IMediaControl
    Private ime As IMediaEvent
    Private iSeek As IMediaSeeking
    Private nullAudioRender As IBaseFilter
    Private win As IVideoWindow


    Private wVideo As String

    Private VideoDuration As Long
    Private ValidFile As Boolean

    Private Const S_OK As Integer = 0

    ''' <summary>
    ''' Ratio is video width over height. FactorIsX is True when width is at least the height, and
    ''' then fitting scales from the width.
    ''' </summary>
    Private Ratio As Double = 1
    Private FactorIsX As Boolean

    Public ErrorString As String

    Public Event Closing2()

    ''' <summary>
    ''' DirectShow positions are in 100-nanosecond units, so 1 second is 10,000,000.
    ''' </summary>
    Private Const HundredNsPerSecond As Integer = 10000000

    Public ReadOnly Property VideoFile() As String
        Get
            Return wVideo
        End Get
    End Property

    Private Function BuildGraph(ByVal wFile As String) As Boolean
        Try
            ' RenderFile lets DirectShow pick and connect the decoding and rendering filters; a
            ' failing HRESULT becomes an exception and is reported as False.
            Dim hr As Integer = ifg2.RenderFile(wFile, Nothing)
            DsError.ThrowExceptionForHR(hr)
        Catch ex As Exception
            Return False
        End Try
        AddNullAudioRenderer()
        Return True
    End Function

    Private Sub AddNullAudioRenderer()
        ' The null renderer is added once per graph; initFilterGraph clears it so a new graph gets
        ' its own.
        If nullAudioRender Is Nothing Then
            nullAudioRender = New NullRenderer
            ifg2.AddFilter(nullAudioRender, "Null renderer (audio)")
        End If

        'ConnectNullAudioRenderer
        Dim d As IBaseFilter = Nothing
        ' The default sound output is found by its filter name. If the file has no audio, or the
        ' name is not found, nothing is rerouted.
        Dim hr As Integer = ifg2.FindFilterByName("Default DirectSound Device", d) 'Default_DirectSound_Device
        If hr = S_OK Then
            Dim rendererInPin As IPin = DsFindPin.ByDirection(d, PinDirection.Input, 0)
            If rendererInPin IsNot Nothing Then
                Dim audioConnectedTo As IPin
                hr = rendererInPin.ConnectedTo(audioConnectedTo)
                DsError.ThrowExceptionForHR(hr)
                Dim mt As New AMMediaType
                'FYI it seems that the output audio of video files is always PCM raw.. to be checked though
                hr = audioConnectedTo.ConnectionMediaType(mt)
                audioConnectedTo.Disconnect()
                rendererInPin.Disconnect()
                Dim nullAudioRenderPin As IPin = DsFindPin.ByDirection(nullAudioRender, PinDirection.Input, 0)
                hr = audioConnectedTo.Connect(nullAudioRenderPin, mt)
                DsError.ThrowExceptionForHR(hr)
            End If

            ' Removing the sound device filter means the preview plays no audio of its own.
            ifg2.RemoveFilter(d)
        End If
    End Sub

    Private Sub OldNullRenderer()
    End Sub

    Public Function LoadVideo(ByVal wFile As String) As Boolean
        ' Cleared first, so a load that fails at any step leaves the transport methods inert.
        ValidFile = False

        initFilterGraph()
        If BuildGraph(wFile) = False Then Return False
        iSeek = fg


        With iSeek
            Dim seekCaps As AMSeekingSeekingCapabilities

            Dim hr As Integer = .GetCapabilities(seekCaps)
            ' The file is rejected unless it supports both absolute seeking and duration queries,
            ' since Seek relies on absolute positioning.
            If (seekCaps And AMSeekingSeekingCapabilities.CanSeekAbsolute) <> 0 And (seekCaps And AMSeekingSeekingCapabilities.CanGetDuration) <> 0 Then
                hr = iSeek.GetDuration(VideoDuration)
                If VideoDuration = 0 Then
                    ErrorString = "Can't get video duration"
                    Return False
                End If
            Else
                Return False
            End If
        End With

        Dim VideoStreamsFound As Boolean
        Dim mdet As DES.IMediaDet = CType(New DES.MediaDet(), DES.IMediaDet)
        With mdet
            Dim hr As Integer

            ' Set the filename
            hr = .put_Filename(wFile)
            DsError.ThrowExceptionForHR(hr)

            ' Figure out how many streams there are
            Dim streams As Integer
            If hr = 0 Then
                Dim VideoMaxDuration As Double
                Dim BestVideoStream As Boolean = False
                hr = .get_OutputStreams(streams)
                If hr = 0 Then
                    ' Scans streams until the first one whose format is VideoInfo; any failure
                    ' selecting a stream ends the scan.
                    For i As Integer = 0 To streams - 1
                        hr = .put_CurrentStream(i)
                        If hr <> 0 Then Exit For

                        Dim length As Double
                        hr = .get_StreamLength(length)
                        If (hr = 0) AndAlso (length > VideoMaxDuration) Then
                            VideoMaxDuration = length
                        End If

                        Dim StreamGuid As Guid
                        .get_StreamType(StreamGuid)

                        Dim mt As New AMMediaType
                        hr = .get_StreamMediaType(mt)
                        If hr = 0 Then
                            If mt.formatType = FormatType.VideoInfo Then
                                VideoStreamsFound = True
                                Exit For
                            ElseIf mt.formatType = FormatType.WaveEx Then
                            End If
                        End If

                    Next
                End If
            End If
        End With

        win = fg
        win.put_Caption("Preview")

        'Mettere ratio;
        Dim w, h As Integer
        win.get_Width(w)
        win.get_Height(h)
        If VideoStreamsFound = False Then
            ' If no VideoInfo stream was found but the video window reports a size, the file is
            ' still treated as having video.
            If w = 0 And h = 0 Then
                ErrorString = "Can't get video resolution"
                Return False
            Else
                VideoStreamsFound = True
            End If
        End If

        'ratio=w/h
        FactorIsX = True
        If h > w Then FactorIsX = False
        Ratio = w / h

        Dim Factor As Double
        If FactorIsX Then
            ' Scales so the larger video side matches the form's current client side. For example,
            ' a 320×240 video in a 640-wide client gives Factor 2 and a 640×480 client area.
            Factor = ClientRectangle.Width / w
        Else
            Factor = ClientRectangle.Height / h
        End If

        w = w * Factor : h = h * Factor
        Dim s As Size = Me.ClientSize
        s.Width = w : s.Height = h
        Me.ClientSize = s

        win.put_Width(w)
        win.put_Height(h)
        win.put_Left(0)
        win.put_Top(0)
        ' The video window becomes a child of this form at 0,0, so it moves with the form.
        win.put_Owner(Me.Handle)
        win.put_WindowStyle(WindowStyle.Child)

        ValidFile = VideoStreamsFound

        ' Run followed by Pause cues the graph on a frame without starting playback.
        imc.Run()
        imc.Pause()

        Return VideoStreamsFound
    End Function

    Private Sub ReleaseFilterGraph()
        If fg IsNot Nothing Then
            ' Errors are swallowed because this runs while the form closes.
            Try
                imc.Stop()
                If Marshal.IsComObject(fg) Then Marshal.ReleaseComObject(fg)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub initFilterGraph()
        If fg IsNot Nothing Then
            Dim hr As Integer
            ' A previous graph is stopped and released before the new one is created, and every
            ' interface field is then repointed to the new graph.
            hr = imc.Stop()
            DsError.ThrowExceptionForHR(hr)
            If Marshal.IsComObject(fg) Then Marshal.ReleaseComObject(fg)
            ' The null renderer belonged to the old graph; the new graph gets its own.
            nullAudioRender = Nothing
        End If
        fg = New FilterGraph
        ifg2 = fg
        imc = fg
        ime = fg
    End Sub

    Private Sub frmVideoPreview_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing2 is raised before the graph is released, so the owner drops its reference first.
        RaiseEvent Closing2()
        ReleaseFilterGraph()
    End Sub

    Public Sub StartPlayback()
        If ValidFile Then imc.Run()
    End Sub

    Public Sub StopPlayback()
        If ValidFile Then imc.Pause()
    End Sub

    Public Sub Seek(ByVal NewPosSecs As Double)
        If ValidFile = False Then Exit Sub
        Dim hr As Integer
        ' Converts seconds to reference time: 2.5 s becomes 25,000,000. Only the start position is
        ' set; the stop position is left unchanged.
        hr = iSeek.SetPositions(CLng(NewPosSecs * HundredNsPerSecond), AMSeekingSeekingFlags.AbsolutePositioning, Nothing, AMSeekingSeekingFlags.NoPositioning)
        DsError.ThrowExceptionForHR(hr)
    End Sub

    Private Sub frmVideoPreview_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        If ValidFile = False Then Exit Sub
    End Sub

    Private Sub frmVideoPreview_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If ValidFile = False Then Exit Sub
        Dim Factor As Double = 1
        Dim w As Integer = Me.ClientRectangle.Width
        Dim h As Integer = Me.ClientRectangle.Height
        ' A minimized form has a zero client area, which leaves nothing to fit.
        If w = 0 OrElse h = 0 Then Exit Sub
        ' Keeps the video's aspect ratio inside the client area. With Ratio 16/9 and an 800×300
        ' client, h = 800 / 1.78 = 450 exceeds 300, so h becomes 300 and w = 533.
        If FactorIsX Then 'ok ridimensiona x in base a H
            Factor = ClientRectangle.Width / w
            h = w / Ratio
            If h > Me.ClientRectangle.Height Then h = Me.ClientRectangle.Height : w = Ratio * h
        Else
            Factor = ClientRectangle.Height / h
            w = Ratio * h
            If w > Me.ClientRectangle.Width Then w = Me.ClientRectangle.Width : h = w / Ratio
        End If

        win.put_Width(w * Factor)
        win.put_Height(h * Factor)
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
