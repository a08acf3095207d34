' Handles the video side of the track editor, and declares the per-channel control bundle and
' ruler caption record the editor uses. It reacts to the project's video messages by laying out
' the video bar and by opening, closing, seeking and starting or stopping a separate preview
' window. It also paints a strip of video snapshots aligned to the beat timeline. The strip is
' drawn into a cached bitmap that is rebuilt only when scroll position, zoom or snapshot width
' change, or when the cache has been cleared. Each paint then copies the cache and draws the
' playback cursor over it.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Math
Imports AudioEngine
Imports GUIControls

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form

#Region "Declarations: Working project, Instruments/GUI structure, Pen declarations, Misc"

    ''' <summary>
    ''' Groups the controls of one track row, which is either audio or MIDI as fixed at
    ''' construction. Only the matching controller and channel fields are meant to be used; the
    ''' other pair stays Nothing.
    ''' </summary>
    Private Class ChannelData
        Public ReadOnly IsAudioChannel As Boolean
        Public ReadOnly Property Controller() As GFControlClass
            Get
                ' Both controller types are returned as their shared base, so callers need no
                ' audio/MIDI branch.
                Return If(IsAudioChannel, CType(AudioController, GFControlClass), CType(MidiController, GFControlClass))
            End Get
        End Property

        Public ReadOnly Property ID() As Long
            Get
                ' Reads the ID from whichever channel field matches the kind, so that field must
                ' be assigned before ID is read or the access fails on Nothing.
                Return If(IsAudioChannel, AudioChannel.ID, MidiChannel.ID)
            End Get
        End Property
        ''' <summary>
        ''' Not created here, unlike TrackSettingsCtrl, so it must be assigned before SetControlsY
        ''' or SetControlsHeight are called.
        ''' </summary>
        Public TrackEventsCtrl As GFTrackEventsCtrlParentClass
        Public TrackSettingsCtrl As New GFTrackEditSettingsCtrl
        Public AudioController As AudioChannelController
        Public MidiController As MidiChannelController
        Public AudioChannel As AudioChannel
        Public MidiChannel As MidiChannel

        Public Sub New(ByVal IsAudioChannel As Boolean)
            Me.IsAudioChannel = IsAudioChannel
            ' Only the controller for this row's kind is created, which is what lets Controller
            ' and the Set methods branch on IsAudioChannel alone.
            If IsAudioChannel Then AudioController = New AudioChannelController Else MidiController = New MidiChannelController

        End Sub

        ''' <summary>
        ''' Moves every control in the row to the same top edge so the row stays aligned.
        ''' </summary>
        Sub SetControlsY(ByVal Y As Integer)
            If IsAudioChannel Then
                AudioController.SetRectangleTop(Y)
            Else
                MidiController.SetRectangleTop(Y)
            End If
            TrackEventsCtrl.SetRectangleTop(Y)
            TrackSettingsCtrl.SetRectangleTop(Y)
        End Sub

        Sub SetControlsHeight(ByVal NewHeight As Integer)

            If IsAudioChannel Then
                ' The controller's current height is the change check: if it already matches, the
                ' event and settings controls are assumed to match too and no resize work is done.
                If AudioController.Rect.Height = NewHeight Then Exit Sub
                AudioController.Rect.Height = NewHeight
                ' Heights are assigned before Resize and ResizeVertical run, so those calls see
                ' the new size.
                TrackEventsCtrl.Rect.Height = NewHeight : TrackEventsCtrl.Resize()
                TrackSettingsCtrl.Rect.Height = NewHeight
                AudioController.ResizeVertical()
            Else
                If MidiController.Rect.Height = NewHeight Then Exit Sub
                MidiController.Rect.Height = NewHeight
                TrackEventsCtrl.Rect.Height = NewHeight : TrackEventsCtrl.Resize()
                TrackSettingsCtrl.Rect.Height = NewHeight
                MidiController.ResizeVertical()
            End If
        End Sub


    End Class

    ''' <summary>
    ''' A positioned text label on the ruler; Type acts as a priority that sorting and overlap
    ''' checks are built around.
    ''' </summary>
    Private Class pvRulerCaptionData
        Implements IComparable(Of pvRulerCaptionData)

        Public X As Integer
        Public Value As Double
        Public Type As Integer
        Public TextSize As SizeF
        Public Secs As Double
        Public Displayed As Boolean

        Public ReadOnly Property Left() As Integer
            Get
                Return X
            End Get
        End Property

        Public ReadOnly Property Right() As Integer
            Get
                ' CInt rounds, so Right can differ by one pixel from X plus the fractional text
                ' width.
                Return CInt(X + TextSize.Width)
            End Get
        End Property

        Public Function Intersects(ByVal other As pvRulerCaptionData) As Boolean
            ' Both rectangles share y 0 and height 10, so only horizontal overlap decides the
            ' result. IntersectsWith treats touching edges as no overlap, so a caption ending at x
            ' 50 and one starting at 50 do not intersect.
            Dim MyRect As New Rectangle(X, 0, CInt(TextSize.Width), 10)
            Dim OtherRect As New Rectangle(other.X, 0, CInt(other.TextSize.Width), 10)
            Return MyRect.IntersectsWith(OtherRect)
        End Function

        Public Function CompareTo(ByVal other As pvRulerCaptionData) As Integer Implements IComparable(Of pvRulerCaptionData).CompareTo
            ' Sorts by Type descending, then X ascending: a Type 2 caption comes before any Type 1
            ' caption, and among equal types the leftmost comes first.
            Dim TypeDiff As Integer = other.Type - Type
            If TypeDiff <> 0 Then Return TypeDiff
            Return X - other.X
        End Function

        Public Sub New()
        End Sub

        Public Sub New(ByVal X As Integer, ByVal Value As Double, ByVal Type As Integer)
            Me.X = X
            Me.Value = Value
            Me.Type = Type
        End Sub
    End Class

    Public Delegate Sub Editor_SelectionChangedEventHandler()

    Private Enum MouseHandlingMode_Enum
        None
        SelectionBox
        MoveEvents
        ResizeLeft
        ResizeRight
        SetFadeIn
        SetFadeOut
        Brush
        AutomationMovePoints
    End Enum

    Private Enum WorkMode_Enum
        Audio
        Midi
        Both
    End Enum

#End Region

#Region "Project working routines"

    ''' <summary>
    ''' Single entry point for video messages from the project. Some cases call this handler again
    ''' with a different message to reuse their handling.
    ''' </summary>
    Private Sub wProject_VideoObjectMessage(ByVal Sender As Object, ByVal Message As Project_VideoInfo.MessagesEnum, ByVal MessageData As Object) Handles wProject.VideoObjectMessage
        Select Case Message
            Case Project_VideoInfo.MessagesEnum.VideoBarChanged
                ' The bar height follows the snapshot height even when the bar ends up hidden.
                PanelVideo.Height = Project.Video.SnapshotHeight
                ' The bar shows only when a video file exists and the user has not hidden it. The
                ' events container is then stacked under the video panel, or under the ruler, and
                ' the resize handler re-lays out the form.
                If Project.Video.HasVideoFile And Project.Video.ShowVideoBar Then
                    PanelVideo.Visible = True
                    PanelContainer.Top = PanelVideo.Bottom + 1
                Else
                    PanelVideo.Visible = False
                    PanelContainer.Top = RulerPanel.Bottom + 1
                End If
                frmTrackEditor_Resize(Me, Nothing)
            Case Project_VideoInfo.MessagesEnum.VideoChanged
                ' A new video turns the bar back on, reopens the preview window for the new file,
                ' and drops the cached strip so the next paint rebuilds it from the new snapshots.
                Project.Video.ShowVideoBar = True
                wProject_VideoObjectMessage(Nothing, Project_VideoInfo.MessagesEnum.VideoShowWindow, Nothing)
                VideoBar_CacheBitmap = Nothing
            Case Project_VideoInfo.MessagesEnum.VideoShowWindow
                ' Any existing preview is closed first, so at most one preview window is open.
                If wfrmVideo IsNot Nothing Then wfrmVideo.Close() : wfrmVideo = Nothing
                If Project.Video.VideoFile <> "" Then
                    wfrmVideo = New frmVideoPreview
                    ' Places the preview near the main form's bottom-right corner, 20 px in from
                    ' the right edge and 30 px up from the bottom.
                    wfrmVideo.Left = GlobalModule.frmMainObj.Right - wfrmVideo.Width - 20
                    wfrmVideo.Top = GlobalModule.frmMainObj.Bottom - wfrmVideo.Height - 30
                    wfrmVideo.Show(Me)
                    If wfrmVideo.LoadVideo(Project.Video.VideoFile) = False Then
                        ' On a failed load the window is discarded, so later messages find
                        ' wfrmVideo Nothing and skip it.
                        MsgBox("Error loading video file" & vbCrLf & wfrmVideo.ErrorString, MsgBoxStyle.Critical, "Video Preview")
                        wfrmVideo.Close() : wfrmVideo = Nothing
                    Else
                        ' If the project is already playing, the new window jumps to the cursor
                        ' and is started through the PlaybackStart case, so the picture joins the
                        ' running playback.
                        If Project.IsPlayingOrRecording Then wfrmVideo.Seek(Project.Cursor.PositionSECS) : wProject_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.PlaybackStart, Nothing)
                    End If
                End If

            Case Project_VideoInfo.MessagesEnum.VideoCloseWindow
                If wfrmVideo IsNot Nothing Then wfrmVideo.Close() : wfrmVideo = Nothing

            Case Project_VideoInfo.MessagesEnum.PlaybackStart
                If wfrmVideo IsNot Nothing Then wfrmVideo.StartPlayback()
            Case Project_VideoInfo.MessagesEnum.PlaybackStop
                If wfrmVideo IsNot Nothing Then wfrmVideo.StopPlayback()

            Case Project_VideoInfo.MessagesEnum.PosChanged
                Dim PosData As Project_VideoInfo.MessageData_PosChanged = MessageData
                ' Seeks only while stopped; during playback the preview runs on its own clock
                ' instead of chasing every position change.
                If wfrmVideo IsNot Nothing AndAlso Not wProject.IsPlayingOrRecording Then
                    wfrmVideo.Seek(PosData.NewPositionSecs)
                End If
                If PanelVideo.Visible Then
                    With PanelVideo.ClientRectangle
                        ' Repaints only the area right of EventsStartX, where snapshots and cursor
                        ' are drawn.
                        PanelVideo.Invalidate(New Rectangle(EventsStartX, 0, .Width - EventsStartX, .Height))
                    End With
                End If

        End Select
    End Sub

#End Region

#Region "Declarations: Global variables and class declarations"


#End Region

#Region "Video Bar"



    Private Sub PanelVideo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PanelVideo.MouseDown
        ' A click anywhere on the video bar is forwarded as a playback cursor click at that x.
        evClickPlaybackCursor(Me, e.X)
    End Sub



    Private Sub PanelVideo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PanelVideo.Paint
        If Project.Video.HasVideoFile = False Then Exit Sub
        ' The cached strip is rebuilt when scroll position, zoom or snapshot width changed since
        ' the last build, or when the cache was cleared.
        If VideoBar_PrevBeatPos <> ViewBeatPos OrElse
            VideoBar_PrevViewPixelsPerBeat <> ViewPixelsPerBeat OrElse
            VideoBar_PrevSnapshotWidth <> Project.Video.SnapshotWidth OrElse VideoBar_CacheBitmap Is Nothing Then

            With (PanelVideo.ClientRectangle)
                VideoBar_CacheBitmap = New Bitmap(.Width, Project.Video.SnapshotHeight)

                Dim g As Graphics = Graphics.FromImage(VideoBar_CacheBitmap)
                Dim DoResize As Boolean = Project.Video.SnapshotResizeRatio <> 1

                Dim ypos As Integer
                Dim BeatsPerSnapshot As Integer
                Dim Width As Integer

                Width = Project.Video.SnapshotWidth
                ' Each snapshot covers a whole number of beats, always one more than the integer
                ' quotient. With SnapshotWidth 100 and 30 px per beat: 100 \ 30 = 3, plus 1 gives
                ' 4 beats, and tiles step 120 px.
                BeatsPerSnapshot = Width \ ViewPixelsPerBeat + 1
                Width = BeatsPerSnapshot * ViewPixelsPerBeat

                Dim xpos, xBeatN As Integer
                ' Tiles are anchored to beat multiples of BeatsPerSnapshot, so scrolling does not
                ' reshuffle them. With ViewBeatPos 6 and 4 beats per tile, the first tile starts
                ' at beat 4, 2 × 30 = 60 px left of EventsStartX; the clip set below hides that
                ' part.
                If ViewBeatPos Mod BeatsPerSnapshot = 0 Then
                    xpos = EventsStartX : xBeatN = ViewBeatPos
                Else
                    xpos = EventsStartX - (ViewBeatPos Mod BeatsPerSnapshot) * ViewPixelsPerBeat
                    xBeatN = ViewBeatPos - (ViewBeatPos Mod BeatsPerSnapshot)
                End If

                Do While xpos < PanelVideo.Width
                    Dim TempoMapIdx As Integer

                    ' Converts the tile's start beat to seconds through the MIDI clock's tempo
                    ' map, so tile images follow tempo changes.
                    Dim SecPos As Double = Project.AudioEngine.MidiClock.GetSample_From_BeatN(xBeatN, TempoMapIdx) / AE.SampleRate

                    Dim NearestSnapshot As Integer = Project.Video.Util_GetNearestSnapshotIndex(SecPos)

                    Dim im As Image = Project.Video.SnapshotImage(NearestSnapshot)
                    If im IsNot Nothing Then
                        ' When snapshots are scaled, the image is drawn at SnapshotWidth by
                        ' SnapshotHeight. The step to the next tile is still the beat-rounded
                        ' Width, so tiles can leave a gap between them.
                        If DoResize Then
                            Dim DestRect As Rectangle = New Rectangle(xpos, 0, Project.Video.SnapshotWidth, Project.Video.SnapshotHeight)
                            Dim SourceRect As Rectangle = New Rectangle(0, 0, im.Width, im.Height)
                            g.DrawImage(im, DestRect, SourceRect, GraphicsUnit.Pixel)
                        Else
                            g.DrawImage(im, New Point(xpos, 0))
                        End If
                    End If
                    xpos = xpos + Width : xBeatN = xBeatN + BeatsPerSnapshot
                Loop

                ' The Graphics made from the bitmap is disposed here; the bitmap itself is kept as
                ' the cache.
                g.Dispose()
                'image has been made/remade on cache
            End With
            ' Remembers the inputs this cache was built for, so the next paint can tell whether it
            ' is still valid.
            VideoBar_PrevBeatPos = ViewBeatPos
            VideoBar_PrevViewPixelsPerBeat = ViewPixelsPerBeat
            VideoBar_PrevSnapshotWidth = Project.Video.SnapshotWidth
        End If

        ' Clips off everything left of EventsStartX, including the leading part of a tile that
        ' starts before the view.
        e.Graphics.SetClip(New Rectangle(EventsStartX, 0, PanelVideo.Width, PanelVideo.Height))
        e.Graphics.DrawImage(VideoBar_CacheBitmap, 0, 0)
        'Shows CACHED image with modifications (e.g. cursor)


        Dim CursorBeatOffset As Double = PlaybackCursor.Position - ViewBeatPos
        ' The cursor is drawn on every paint over the cached image, and only when it lies at or
        ' after the view start and inside the events container's width.
        If CursorBeatOffset >= 0 Then
            Dim PosPX As Integer = CInt(CursorBeatOffset * ViewPixelsPerBeat + EventsStartX)
            If PosPX < Me.GfControlContainer1.Width Then
                e.Graphics.DrawLine(CursorPen, PosPX - 1, 0, PosPX - 1,
                                    PanelVideo.ClientRectangle.Height)
            End If
        End If
    End Sub

    Private Sub wfrmVideo_Closing2() Handles wfrmVideo.Closing2
        ' The preview raises Closing2 while closing, so the reference is cleared and later
        ' messages skip the closed window.
        wfrmVideo = Nothing
    End Sub

    Private Sub lblHideVideo_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHideVideo.LinkClicked
        If Project Is Nothing Then Exit Sub
        ' Only clears the flag; the panel is hidden when the VideoBarChanged case runs.
        Project.Video.ShowVideoBar = False
    End Sub


    Private Sub btnVideoBarZoomIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnVideoBarZoomIn.Click
        If Project Is Nothing Then Exit Sub
        ' Changes the snapshot size, then raises VideoBarChanged so VideoObjectMessage handlers
        ' resize the bar. A changed snapshot width also makes the next paint rebuild the cache.
        Project.Video.SnapZoomIn()
        Project.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VideoBarChanged, Nothing)
    End Sub

    Private Sub btnVideoBarZoomOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnVideoBarZoomOut.Click
        If Project Is Nothing Then Exit Sub
        Project.Video.SnapZoomOut()
        Project.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VideoBarChanged, Nothing)
    End Sub

#End Region


End Class
