' Lets the user drop one media file onto the dialog, checks through DirectShow that it can be
' rendered and carries video, and shows a paused preview window inside the form with play, stop
' and a seek bar. The drop handler calls LoadFile, which rebuilds the graph through
' initFilterGraph, reads the duration, scans the streams and embeds the video window. Timer1 then
' polls the playback position and the graph's event queue, and TrackBar1 maps 0–100 onto
' VideoDuration. An empty wVideoFile makes the playback handlers return early and makes OK refuse
' to close. SelectedVideoFile exposes the chosen path.
Imports System.Runtime.InteropServices
Imports DirectShowLib.DES
Imports DirectShowLib
Imports GUIControls

Public Class frmAddVideoFile
    'This form is adapted from code in DirectShowLib-2005 samples.

    'class variables to contain a reference to the graph
    Private fg As FilterGraph
    Private ifg2 As IFilterGraph2
    Private imc As IMediaControl
    Private ime As IMediaEvent
    Private iSeek As IMediaSeeking

    'used to store total video run time
    Private VideoDuration As Long
    'used to store the selected file
    Private wVideoFile As String

    'should we render a preview in a child of this form?
    Private Const UseChildPreview As Boolean = True

    Private Const WM_DISPLAYCHANGE As Integer = &H7E

    Private Const WM_CLOSE As Integer = &H10

    ''' <summary>
    ''' HRESULT success code. Comparing against it treats other success codes, such as S_FALSE, the
    ''' same as failures.
    ''' </summary>
    Private Const S_OK As Integer = 0

    ''' <summary>
    ''' Holds the path only after a successful load, because the drop handler clears it when
    ''' LoadFile fails.
    ''' </summary>
    Public ReadOnly Property SelectedVideoFile() As String
        Get
            Return wVideoFile
        End Get
    End Property

    ''' <summary>
    ''' Releases only the graph object, so callers must clear the interface fields themselves, as
    ''' FormClosing does.
    ''' </summary>
    Private Sub ReleaseFilterGraph()
        If Not (fg Is Nothing) Then
            If Marshal.IsComObject(fg) Then Marshal.ReleaseComObject(fg)
        End If
    End Sub

    Private Sub initFilterGraph()
        If Not (fg Is Nothing) Then
            Dim hr As Integer = 0

            ' The previous graph is stopped before it is released, so an earlier preview stops
            ' playing when a new file is dropped.
            hr = imc.Stop()
            DsError.ThrowExceptionForHR(hr)

            If Marshal.IsComObject(fg) Then Marshal.ReleaseComObject(fg)
        End If

        fg = New FilterGraph
        ifg2 = CType(fg, IFilterGraph2)
        imc = CType(fg, IMediaControl)
        ime = CType(fg, IMediaEvent)
    End Sub

    ''' <summary>
    ''' Returns True only when the file renders and has video. It returns False on a render failure,
    ''' a reported duration of zero, a MediaDet failure, or no video stream together with a
    ''' zero-size video window.
    ''' </summary>
    Private Function LoadFile(ByVal wFile As String) As Boolean
        Dim hr As Integer = 0
        Dim hasVideo As Boolean = False

        ' Reset first so that a failed load does not keep the previous file's duration.
        VideoDuration = 0

        initFilterGraph()

        'Have the graph construct the appropriate filters
        'and connect them automatically
        Try
            hr = ifg2.RenderFile(wFile, Nothing)
            DsError.ThrowExceptionForHR(hr)
        Catch ex As Exception
            Return False
        End Try

        'Get Duration
        iSeek = CType(fg, IMediaSeeking)

        Dim caps As AMSeekingSeekingCapabilities
        hr = iSeek.GetCapabilities(caps)

        ' The duration is read only when the graph can both seek absolutely and report it.
        ' Otherwise VideoDuration stays 0 and the seek bar is disabled.
        If ((caps And AMSeekingSeekingCapabilities.CanSeekAbsolute) <> 0) AndAlso ((caps And AMSeekingSeekingCapabilities.CanGetDuration) <> 0) Then

            'Get total run time of file (units of 100 nanoseconds)
            hr = iSeek.GetDuration(VideoDuration)

            If VideoDuration = 0 Then
                'If the Duration is 0, then this file is probably corrupt and cannot be played.
                Return False
            Else
                TrackBar1.Enabled = True
            End If

        Else
            TrackBar1.Enabled = False
        End If

        ' Does it have video?
        Dim dev As MediaDet
        Dim md As IMediaDet

        ' A separate MediaDet object opens the file just to inspect its streams. It is released on
        ' both the error path and the normal path.
        dev = New MediaDet
        md = CType(dev, IMediaDet)

        Try
            hr = md.put_Filename(wFile)
            DsError.ThrowExceptionForHR(hr)
        Catch ex As Exception
            If Marshal.IsComObject(dev) Then Marshal.ReleaseComObject(dev)
            Return False
        End Try

        ' ThrowExceptionForHR passes non-S_OK success codes, so this check skips the stream scan
        ' in that case.
        If hr = S_OK Then
            Dim Count, i As Integer
            Dim needspeak As Boolean = False

            hr = md.get_OutputStreams(Count)

            If hr = S_OK Then
                For i = 0 To Count Step 1
                    hr = md.put_CurrentStream(i)

                    If hr <> S_OK Then
                        Exit For
                    End If

                    Dim guid As Guid
                    hr = md.get_StreamType(guid)

                    Dim amt As New AMMediaType
                    hr = md.get_StreamMediaType(amt)

                    If hr = S_OK Then
                        ' A VideoInfo format marks a video stream. The media type is freed here
                        ' because Exit For skips the free below.
                        If amt.formatType = FormatType.VideoInfo Then
                            hasVideo = True
                            DsUtils.FreeAMMediaType(amt)
                            Exit For
                        ElseIf amt.formatType = FormatType.WaveEx Then
                        End If
                    End If
                    DsUtils.FreeAMMediaType(amt)
                Next
            End If
        End If

        'release COM references
        If Marshal.IsComObject(dev) Then Marshal.ReleaseComObject(dev)

        'get interface that contains size info 
        Dim wnd As IVideoWindow = CType(fg, IVideoWindow)

        'put window in preview form
        wnd.put_Caption("Preview")

        Dim iWidth, iHeight As Integer
        wnd.get_Width(iWidth)
        wnd.get_Height(iHeight)

        ' Fallback when no VideoInfo stream was found. A video window with a nonzero width or
        ' height still counts as video, and only 0×0 is rejected.
        If Not hasVideo Then
            If iWidth = 0 And iHeight = 0 Then
                Return False
            End If

            hasVideo = True
        End If

        ' Coordinates are relative to the form, because the form becomes the window's owner and
        ' the window is made a child.
        wnd.put_Width(DPI.ScaleX(160))
        wnd.put_Height(DPI.ScaleY(120))
        wnd.put_Left(DPI.ScaleX(290))
        wnd.put_Top(DPI.ScaleY(10))

        'set owner as form control
        wnd.put_Owner(Me.Handle)

        'WS_CHILD needed to receive mouse clicks.
        wnd.put_WindowStyle(WindowStyle.Child)

        ' get the video ready to play but get it out of the starting block
        imc.Run()
        ' Running then pausing cues the graph with a frame on screen, so btnPlay only has to call
        ' Run.
        imc.Pause()

        Return hasVideo
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' An empty path means no file loaded successfully, so the dialog cannot return OK.
        If wVideoFile = "" Then
            MsgBox("Please select a video file", MsgBoxStyle.Exclamation, "Error")
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmAddVideoFile_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim FileList As String()
            FileList = CType(e.Data.GetData(DataFormats.FileDrop), String())

            'Only process the first file dropped (in case multiple files were dropped)
            wVideoFile = FileList(0)

            ' On failure the path is cleared, so OK and the playback handlers treat the dialog as
            ' empty.
            If Not LoadFile(wVideoFile) Then
                wVideoFile = ""

                Dim fd As New frmAddVideoErrorDialog
                fd.ShowDialog(Me)

                lblDuration.Text = "Duration: "
                lblFile.Text = ""
            Else
                ' VideoDuration is in 100 ns units, so dividing by 10,000,000 gives seconds, e.g.
                ' 900,000,000 becomes 90.
                lblDuration.Text = "Duration: " & Util.GetMinutesSecsCaption(VideoDuration / 10000000, False, False)
                lblFile.Text = IO.Path.GetFileName(wVideoFile)
                lblDragDropTip.Visible = False
            End If

            lblFile.Visible = True

            TrackBar1.Value = 0

            btnPlay.ImageIndex = 0

            ' Called directly to restore the normal background and hide the drop hint, as if the
            ' drag had left.
            frmAddVideoFile_DragLeave(Nothing, Nothing)
        End If
    End Sub

    Private Sub frmAddVideoFile_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
            lblDrop.Visible = True
            Me.BackColor = Color.WhiteSmoke
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub frmAddVideoFile_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DragLeave
        lblDrop.Visible = False
        Me.BackColor = Color.FromName("Control")
    End Sub

    Private Sub frmAddVideoFile_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The timer is stopped before the graph is released, so Tick does not use released
        ' interfaces.
        Timer1.Enabled = False

        ReleaseFilterGraph()
        ifg2 = Nothing
        imc = Nothing
        ime = Nothing
        iSeek = Nothing
    End Sub

    Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        If imc Is Nothing Then
            Return
        End If

        If wVideoFile = "" Then
            'we're closing
            Return
        End If

        Dim hr As Integer = 0
        Dim fs As FilterState

        ' GetState waits up to 100 ms. If the state cannot be read with S_OK, the else branch
        ' pauses instead of running.
        hr = imc.GetState(100, fs)
        If (hr = S_OK) AndAlso (fs <> FilterState.Running) Then
            hr = imc.Run()
            DsError.ThrowExceptionForHR(hr)
        Else
            hr = imc.Pause()
            DsError.ThrowExceptionForHR(hr)
        End If

        updatePlayButtonIcon()
    End Sub

    Private Sub updatePlayButtonIcon()
        Dim hr As Integer
        Dim fs As FilterState

        hr = imc.GetState(100, fs)

        ' ImageIndex 0 is shown whenever the state reads as not running. Index 1 is shown when it
        ' is running or the state could not be read.
        If (hr = S_OK) AndAlso (fs <> FilterState.Running) Then
            'it's stopped or paused
            btnPlay.ImageIndex = 0
        Else
            btnPlay.ImageIndex = 1
        End If
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        If Not (imc Is Nothing) Then
            If wVideoFile = "" Then
                'we're closing
                Return
            End If

            'Stop and reset to beginning
            TrackBar1.Value = 0

            'seek back to start of file
            iSeek.SetPositions(0L, AMSeekingSeekingFlags.AbsolutePositioning, 0L, AMSeekingSeekingFlags.NoPositioning)

            ' Pause rather than Stop keeps the first frame visible after seeking to 0.
            ' NoPositioning leaves the stop position unchanged.
            imc.Pause()
            updatePlayButtonIcon()
        End If
    End Sub

    ''' <summary>
    ''' Does two jobs on each tick: it moves the seek bar while running and drains one graph event.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If imc Is Nothing Then
            Return
        End If

        If wVideoFile = "" Then
            'we're closing
            Return
        End If

        Dim hr As Integer
        Dim fs As FilterState

        hr = imc.GetState(100, fs)

        If fs = FilterState.Running Then
            Dim pos As Long

            hr = iSeek.GetCurrentPosition(pos)

            If hr = S_OK Then
                ' The position is turned into a percentage, e.g. 450,000,000 of 900,000,000 gives
                ' 50. It is passed through Util.FixBound with 0 and 100 before being set.
                TrackBar1.Value = CInt(Util.FixBound(((pos / VideoDuration) * 100.0), 0, 100))
            End If
        End If

        If ifg2 IsNot Nothing Then
            Dim evCode As EventCode
            Dim lp1, lp2 As IntPtr

            ' A timeout of 0 polls without blocking the UI thread, so each tick takes at most one
            ' queued event.
            hr = ime.GetEvent(evCode, lp1, lp2, 0)

            If (hr = S_OK) Then
                If evCode = EventCode.Complete OrElse evCode = EventCode.UserAbort Then
                    imc.Stop()

                    updatePlayButtonIcon()
                End If

                ' Each event returned with S_OK must have its parameters freed, including events
                ' this handler ignores.
                ime.FreeEventParams(evCode, lp1, lp2)
            End If
        End If
    End Sub

    Private Sub TrackBar1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        If imc Is Nothing Then
            Return
        End If

        If wVideoFile = "" Then
            'we're closing
            Return
        End If

        Dim NewPos As Long
        ' Treats the trackbar value as a percentage of the duration, e.g. 25 with a duration of
        ' 900,000,000 seeks to 225,000,000.
        NewPos = CLng(VideoDuration * (TrackBar1.Value / 100))

        iSeek.SetPositions(NewPos, AMSeekingSeekingFlags.AbsolutePositioning, 0L, AMSeekingSeekingFlags.NoPositioning)
    End Sub
End Class
