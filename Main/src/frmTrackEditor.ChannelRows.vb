' Lays out the track editor as one row per visible project channel, in the project's channel
' order. Each row is a ChannelData that pairs a settings strip, an audio or MIDI controller and an
' events lane inside GfControlContainer1. UpdateChannelsControls stacks the rows from top to
' bottom, offset by AddY. The vertical scrollbar sets AddY and calls back into that layout. Resize
' and track-size changes recompute the scrollbar range from the summed row heights. The Project
' setter must run first, because it wires the context-menu handler and the VU meter timer that the
' rows depend on.
Imports AudioEngine
Imports System.Runtime.InteropServices
Imports Main.Util
Imports System.Drawing.Drawing2D
Imports GUIControls

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form

    'YOU CAN ONLY MAKE CHANGES TO THIS CLASS VIA HELPER ROUTINES IN 'CLS_PROJECT' OR IT'S
    'SUB-MODULES. THIS IS THE WAY ALL PROJECT-RELATED CLASSES SYNCHRONIZE

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As System.Windows.Forms.CreateParams

            ' Starts from the base parameters so every style the form already has is kept, and
            ' only CP_NOCLOSE_BUTTON is ORed into the class style.
            cp = MyBase.CreateParams

            cp.ClassStyle = cp.ClassStyle Or CP_NOCLOSE_BUTTON

            Return cp
        End Get
    End Property

    Public Property Project() As ProjectClass
        Get
            Return wProject
        End Get
        Set(ByVal value As ProjectClass)
            ' The row list is emptied so the next UpdateChannelsControls call rebuilds every row
            ' for the new project.
            Channels.Clear()

            ' The handler is removed from the outgoing project before wProject is replaced, so the
            ' old project can no longer raise context menus on this form.
            If wProject IsNot Nothing Then
                RemoveHandler wProject.ChannelEventsHandler.Show_ChannelTitleBar_ContextMenu, AddressOf Show_ChannelTitleBar_ContextMenu
            End If

            wProject = value

            If value Is Nothing Then
                Me.PlaybackCursor = Nothing
            Else
                Me.PlaybackCursor = value.Cursor
            End If

            ' The timer runs only while a project is loaded, ticking every 50 ms.
            If value IsNot Nothing Then
                VUMeterTimer.Enabled = True
                VUMeterTimer.Interval = 50

                AddHandler wProject.ChannelEventsHandler.Show_ChannelTitleBar_ContextMenu, AddressOf Show_ChannelTitleBar_ContextMenu
            Else
                VUMeterTimer.Enabled = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Linear search of Channels by channel ID, returning Nothing when no row exists yet;
    ''' UpdateChannelsControls uses that Nothing to decide to create a row.
    ''' </summary>
    Private Function GetChannelData(ByVal ID As Long) As ChannelData
        For Each Chn As ChannelData In Channels
            If Chn.ID = ID Then
                Return Chn
            End If
        Next
        Return Nothing
    End Function

    Public Property Mode() As GFTrackEventsCtrlParentClass.TrackEditorModeENUM
        Get
            Return Me.wMode
        End Get
        Set(ByVal value As GFTrackEventsCtrlParentClass.TrackEditorModeENUM)
            ' Pushes the mode to every existing lane; lanes created later receive wMode in
            ' util_CreateControls.
            Me.wMode = value

            For Each Itm As ChannelData In Me.Channels
                Itm.TrackEventsCtrl.Mode = Me.wMode
            Next
        End Set
    End Property

    Public Sub UpdateChannelsControls()
        If Me.wProject.AudioChannels.Count + Me.wProject.MidiChannels.Count <> Me.wProject.ChannelsOrder.Count Then
        End If

        ' CurY is the running top of the next row before the scroll offset AddY is applied, and
        ' each row adds its height plus a 1-pixel gap. MidiChnIndex counts only visible MIDI rows,
        ' so colours follow position among them: for the order audio, MIDI, hidden MIDI, MIDI, the
        ' two shown MIDI rows get colours 0 and 1.
        Dim CurY As Integer = 0
        Dim MidiChnIndex As Integer = 0

        Dim I As Integer

        For I = 0 To Me.wProject.ChannelsOrder.Count - 1
            Dim ID As Long = Me.wProject.ChannelsOrder(I)

            If CType(Me.wProject.Channel(ID), iChannelCommonProperties).Visible Then
                ' The audio lookup is tried first, and a Nothing result is taken to mean the ID
                ' belongs to a MIDI channel; if that lookup also fails, an exception is thrown.
                Dim Chn As AudioChannel = Me.wProject.AudioChannel(ID)
                If Not Chn Is Nothing Then
                    Dim Itm As ChannelData = GetChannelData(Chn.ID)

                    If Not Itm Is Nothing Then
                        ' An existing row is only moved and resized. A missing row is built by
                        ' util_CreateControls, which advances CurY itself through ByRef.
                        Itm.SetControlsY(CurY + AddY)
                        Itm.SetControlsHeight(Chn.HeightPixels)

                        CurY += CType(Itm.AudioController, GUIControls.GFControlClass).Rect.Height + 1
                    Else
                        Itm = util_CreateControls(Chn, CurY)

                        Me.Channels.Add(Itm)
                    End If

                    Itm.TrackEventsCtrl.EventsColor = Color.FromArgb(Chn.EventsColorRGB)

                    Itm.TrackEventsCtrl.UpdateEvents()
                Else
                    Dim MidiChn As MidiChannel = Me.wProject.MidiChannel(ID)

                    If MidiChn Is Nothing Then
                        Throw New Exception("Unknown channel type")
                    Else
                        Dim Itm As ChannelData = GetChannelData(MidiChn.ID)

                        If Not Itm Is Nothing Then
                            Itm.SetControlsY(CurY + AddY)
                            Itm.SetControlsHeight(MidiChn.HeightPixels)

                            CurY += CType(Itm.MidiController, GUIControls.GFControlClass).Rect.Height + 1
                        Else
                            Itm = util_CreateControls(MidiChn, CurY)

                            Me.Channels.Add(Itm)
                        End If

                        Dim Trk As GFMidiTrackEventsCtrl = DirectCast(Itm.TrackEventsCtrl, GFMidiTrackEventsCtrl)

                        Trk.EventBackBrush = ColorSettings.MidiEventColor(MidiChnIndex)
                        ' The border is the event fill darkened by 70.
                        Trk.EventBorderColor = Util.ColorBrightness(Trk.EventBackBrush, -70)

                        Trk.EventsColor = Color.FromArgb(MidiChn.EventsColorRGB)

                        Trk.UpdateEvents()

                        MidiChnIndex += 1
                    End If
                End If
            End If
        Next

        Me.GfControlContainer1.Refresh()
    End Sub

    Private Sub evTrackSettingsClicked(ByVal Sender As GUIControls.GFTrackEditSettingsCtrl, ByVal Button As KeyEventArgs)
        Dim AudioChn As AudioChannel, MidiChn As MidiChannel
        Dim TmpChn As Object = Me.Project.Channel(Sender.ChannelID)

        ' Any channel that is not an AudioChannel is treated as a MidiChannel.
        If TypeOf TmpChn Is AudioChannel Then
            AudioChn = CType(TmpChn, AudioChannel)
        Else
            MidiChn = CType(TmpChn, MidiChannel)
        End If

        ' Ctrl toggles this channel's selection and leaves the others alone. Shift adds it to the
        ' current selection. A plain click clears all selection first and then selects only this
        ' channel.
        If Button.Control Then
            If Not AudioChn Is Nothing Then
                AudioChn.Selected = Not AudioChn.Selected
            Else
                MidiChn.Selected = Not MidiChn.Selected
            End If
        Else
            If Button.Shift Then
            Else
                Me.Project.Util.ClearChannelSelection()
            End If

            If Not AudioChn Is Nothing Then
                AudioChn.Selected = True
            Else
                MidiChn.Selected = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one row and adds its parts to the container. The controller sits to the right of the
    ''' settings strip, and its right edge becomes X, where the events lane starts. The lane then
    ''' stretches to the container's right edge. On return, CurY has moved past the new row plus a
    ''' 1-pixel gap.
    ''' </summary>
    Private Function util_CreateControls(ByVal SrcChannel As Object, ByRef CurY As Integer) As ChannelData
        Dim Chn As AudioChannel, Itm As ChannelData, X As Integer
        Dim CommonProps As iChannelCommonProperties
        Dim IsAudio As Boolean, MidiChn As MidiChannel

        If TypeOf SrcChannel Is AudioChannel Then
            IsAudio = True

            Chn = CType(SrcChannel, AudioChannel)
        ElseIf TypeOf SrcChannel Is MidiChannel Then
            MidiChn = CType(SrcChannel, MidiChannel)
        Else
            Throw New Exception("Invalid Channel Type")
        End If

        ' IsAudio defaults to False, so only the audio branch sets it and the MIDI branch relies
        ' on that default.
        Itm = New ChannelData(IsAudio)

        Dim ControlHeight As Integer, ControlY As Integer

        ControlY = CurY + AddY

        If IsAudio Then
            ControlHeight = Chn.HeightPixels

            With Itm.AudioController
                CType(Itm.AudioController, GUIControls.GFControlClass).Rect.Y = ControlY
                CType(Itm.AudioController, GUIControls.GFControlClass).Rect.X = Itm.TrackSettingsCtrl.Width
                CType(Itm.AudioController, GUIControls.GFControlClass).Rect.Width = Itm.AudioController.Width
                CType(Itm.AudioController, GUIControls.GFControlClass).Rect.Height = ControlHeight

                .AudioChannel = Chn

                CType(Itm.AudioController, GUIControls.GFControlClass).zOrder = 10

                Itm.AudioChannel = Chn

                X = CType(Itm.AudioController, GUIControls.GFControlClass).Rect.Right

                Itm.TrackSettingsCtrl.ChannelID = Chn.ID
            End With
        Else
            ControlHeight = MidiChn.HeightPixels

            With Itm.MidiController
                CType(Itm.MidiController, GUIControls.GFControlClass).Rect.Y = ControlY
                CType(Itm.MidiController, GUIControls.GFControlClass).Rect.X = Itm.TrackSettingsCtrl.Width
                CType(Itm.MidiController, GUIControls.GFControlClass).Rect.Width = Itm.MidiController.Width
                CType(Itm.MidiController, GUIControls.GFControlClass).Rect.Height = ControlHeight

                .MidiChannel = MidiChn

                CType(Itm.MidiController, GUIControls.GFControlClass).zOrder = 10

                Itm.MidiChannel = MidiChn

                X = CType(Itm.MidiController, GUIControls.GFControlClass).Rect.Right

                Itm.TrackSettingsCtrl.ChannelID = MidiChn.ID
            End With
        End If

        With Itm.TrackSettingsCtrl
            .Rect.Y = ControlY
            .Rect.X = 0
            ' The settings strip gets ControlHeight passed through DPI.UnScaleY, while the
            ' controller and the lane use ControlHeight directly.
            .Rect.Height = GUIControls.DPI.UnScaleY(ControlHeight)
            .Rect.Width = 66
        End With

        CommonProps = CType(SrcChannel, iChannelCommonProperties)
        Itm.TrackSettingsCtrl.SetEditMode(CommonProps.EditMode)

        ' Each strip's events go to this form's handlers. The handlers find the channel through
        ' the strip's ChannelID, which is set above.
        AddHandler Itm.TrackSettingsCtrl.ChangeEditMode, AddressOf evChangeEditMode
        AddHandler Itm.TrackSettingsCtrl.ChangeViewSize, AddressOf evChangeTrackSize
        AddHandler Itm.TrackSettingsCtrl.Clicked, AddressOf evTrackSettingsClicked

        AddHandler Itm.TrackSettingsCtrl.AutomationButton_Clicked, AddressOf evChannelAutomationButton_Clicked

        If IsAudio Then
            Itm.TrackEventsCtrl = New GFAudioTrackEventsCtrl(Me.wProject)

            Itm.TrackEventsCtrl.Automation = Chn.Automation
            Itm.TrackEventsCtrl.SourceEvents = Chn.AudioEngineEvents
            Itm.TrackEventsCtrl.SourceChannelID = Chn.ID
            Itm.TrackEventsCtrl.ViewBeatPos = Me.ViewBeatPos
        Else
            Itm.TrackEventsCtrl = New GFMidiTrackEventsCtrl(Me.wProject)

            Itm.TrackEventsCtrl.Automation = MidiChn.Automation
            Itm.TrackEventsCtrl.SourceEvents = MidiChn.AudioEngineEvents
            Itm.TrackEventsCtrl.SourceChannelID = MidiChn.ID
            Itm.TrackEventsCtrl.ViewBeatPos = Me.ViewBeatPos
        End If

        Me.AddHandler_iGFTrackEventCtrl(CType(Itm.TrackEventsCtrl, iGFTrackEventCtrl))
        ' The lane edits what the channel's edit mode allows, as evChangeEditMode sets it.
        Itm.TrackEventsCtrl.EventsEditable = (CommonProps.EditMode = GUIControls.GFTrackEditSettingsCtrl.EditModeENUM.Events OrElse CommonProps.EditMode = GUIControls.GFTrackEditSettingsCtrl.EditModeENUM.All)
        Itm.TrackEventsCtrl.AutomationEditable = (CommonProps.EditMode = GUIControls.GFTrackEditSettingsCtrl.EditModeENUM.Auto OrElse CommonProps.EditMode = GUIControls.GFTrackEditSettingsCtrl.EditModeENUM.All)

        With Itm.TrackEventsCtrl
            .Rect.Y = ControlY
            .Rect.X = X
            .Rect.Height = ControlHeight
            .Rect.Width = GfControlContainer1.Width - .Rect.Left
        End With

        Itm.TrackEventsCtrl.PixelsPerBeat = ViewPixelsPerBeat

        If IsAudio Then
            GfControlContainer1.AddControl(CType(Itm.AudioController, GUIControls.GFControlClass))

            ' The VU meter starts at -100 on all four inputs until the timer supplies real levels.
            Itm.AudioController.SetVUMeterValue(-100, -100, -100, -100)

            Itm.AudioController.ResizeVertical()
            Itm.AudioController.UpdateAllProperties()
        Else
            GfControlContainer1.AddControl(CType(Itm.MidiController, GUIControls.GFControlClass))

            Itm.MidiController.ResizeVertical()
        End If

        Itm.TrackEventsCtrl.Mode = Me.wMode

        GfControlContainer1.AddControl(Itm.TrackSettingsCtrl)
        GfControlContainer1.AddControl(Itm.TrackEventsCtrl)

        ' The lane width is set again after Resize, so the lane still reaches the container's
        ' right edge whatever Resize changed.
        Itm.TrackEventsCtrl.Resize()


        Itm.TrackEventsCtrl.Rect.Width = GfControlContainer1.Width - Itm.TrackEventsCtrl.Rect.Left


        CurY += ControlHeight + 1

        Return Itm
    End Function

    Private Sub BtnZoomIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnZoomIn.Click
        ' Zoom moves in steps of 8 DPI-scaled pixels per beat and stays between ScaleX(8) and
        ' ScaleX(64). At 100% scaling, 56 becomes 64, and a further zoom-in from 64 reaches 72 and
        ' is clamped back to 64.
        Me.ViewPixelsPerBeat += GUIControls.DPI.ScaleX(8)
        If Me.ViewPixelsPerBeat > GUIControls.DPI.ScaleX(64) Then Me.ViewPixelsPerBeat = GUIControls.DPI.ScaleX(64)

        UpdateZoom()
    End Sub

    Private Sub BtnZoomOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnZoomOut.Click
        Me.ViewPixelsPerBeat -= GUIControls.DPI.ScaleX(8)
        If Me.ViewPixelsPerBeat < GUIControls.DPI.ScaleX(8) Then Me.ViewPixelsPerBeat = GUIControls.DPI.ScaleX(8)

        UpdateZoom()
    End Sub


    ''' <summary>
    ''' The ruler and every lane are redrawn at the new scale. The video panel is invalidated only
    ''' when the project has a video file.
    ''' </summary>
    Private Sub UpdateZoom()
        Me.RulerPanel.Refresh()

        For Each Itm As ChannelData In Me.Channels
            Itm.TrackEventsCtrl.PixelsPerBeat = Me.ViewPixelsPerBeat
            Itm.TrackEventsCtrl.UpdateEvents()
            Itm.TrackEventsCtrl.Redraw()  'Should NOT need this, but does...
        Next

        If Me.Project.Video.HasVideoFile Then
            PanelVideo.Invalidate()
        End If
    End Sub

    Private Sub frmTrackEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Prevent the user from closing this window
        If Me.Project IsNot Nothing _
            AndAlso e.CloseReason = CloseReason.UserClosing _
            AndAlso Not GlobalModule.frmMainObj.FormIsClosing Then
            ' A user close is cancelled while a project is loaded, unless the main form is itself
            ' closing.
            e.Cancel = True
        End If
    End Sub

    Private Sub frmTrackEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.pvLoadContextMenus()

        Dim wAllScreens() As Screen, W As Integer, I As Integer

        ' The copy cursor is created once. If creation fails, the default cursor set just before
        ' is kept.
        If ArrowCopyCursor Is Nothing Then
            ArrowCopyCursor = Cursors.Default
            Try
                Dim C As New CursorCreator

                ArrowCopyCursor = C.CreateCursor(Cursors.Default, True, True)
            Catch ex As Exception

            End Try

        End If

        ScaleToDPI_Ruler()
        ScaleToDPI()

        Me.GfControlContainer1.BackColor = Color.White

        wAllScreens = Screen.AllScreens

        W = 0

        For I = 0 To wAllScreens.Count - 1
            W += wAllScreens(I).WorkingArea.Width
        Next

        ' W is the summed working-area width of all screens. New Byte(W) gives W+1 entries,
        ' indexed 0 to W, so there is one entry per horizontal pixel even when the view spans
        ' every monitor.
        Me.ViewGridXPos = New Byte(W) {}
    End Sub

    Public Sub UpdateVScrollbar()
        ' Passing Nothing as the sender skips the per-lane width update in Resize, so only the
        ' panel layout and the scrollbar range are recomputed.
        frmTrackEditor_Resize(Nothing, Nothing)
    End Sub

    Private Sub frmTrackEditor_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim CurY As Integer, I As Integer, Diff As Integer

        PanelContainer.Width = Me.ClientRectangle.Width
        PanelContainer.Height = Me.ClientRectangle.Height - PanelContainer.Top

        RulerPanel.Refresh()

        ' Lane widths are recomputed only when the form itself raised Resize. The height sum runs
        ' over every row in Channels.
        For Each Itm As ChannelData In Me.Channels
            If sender Is Me Then
                Itm.TrackEventsCtrl.Rect.Width = GfControlContainer1.Width - Itm.TrackEventsCtrl.Rect.X
                Itm.TrackEventsCtrl.UpdateEvents()
                Itm.TrackEventsCtrl.Redraw()
            End If

            CurY += Itm.TrackEventsCtrl.Rect.Height + 1
        Next

        PanelVZoomButtons.Left = PanelContainer.Width - PanelVZoomButtons.Width
        PanelVZoomButtons.Top = PanelContainer.Height - (Panel3.Height + PanelVZoomButtons.Height)
        VScrollBar1.Height = PanelVZoomButtons.Top
        VScrollBar1.Left = PanelContainer.Width - VScrollBar1.Width

        ' Diff is how far the stacked rows overflow the visible area, after Panel1's height and 32
        ' more pixels are taken off. For example, with rows totalling 600, a container of 500 and
        ' Panel1 at 40, Diff is 600 - (500 - 40 - 32) = 172, which becomes the scrollbar maximum.
        Diff = CurY - (GfControlContainer1.Height - Panel1.Height - 32)

        If Diff > 0 Then
            VScrollBar1.Maximum = Diff
            VScrollBar1.Enabled = True
        Else
            ' When everything fits, the scroll is reset to the top and the rows are laid out again
            ' with no offset.
            VScrollBar1.Enabled = False
            VScrollBar1.Value = 0
            Me.AddY = 0
            VScrollBar1_Scroll(Nothing, Nothing)
        End If

    End Sub


    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        VScrollBar1_Scroll(Nothing, Nothing)
    End Sub

    Private Sub VScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll
        ' A scroll of N pixels moves every row up by N, because AddY is added to each row's Y in
        ' UpdateChannelsControls.
        Me.AddY = -Me.VScrollBar1.Value

        Me.UpdateChannelsControls()
    End Sub

    Private Sub evChannelAutomationButton_Clicked(ByVal Sender As GUIControls.GFTrackEditSettingsCtrl)
        ' If a setup form for this channel is already open, it is brought forward instead of
        ' opening a second one.
        For Each Itm As frmChnAutomationSetup In frmChnAutomationSetup.LoadedForms
            If Itm.ChannelID = Sender.ChannelID Then
                Itm.BringToFront()

                Exit Sub
            End If
        Next

        Dim F As New frmChnAutomationSetup

        F.Project = Me.Project
        F.ChannelID = Sender.ChannelID

        ' The dialog is modal, so it is disposed only after the user closes it.
        F.ShowDialog(Me)
        F.Dispose()

    End Sub

#Region " Event Handlers "
    Private Sub evChangeTrackSize(ByVal Sender As GUIControls.GFTrackEditSettingsCtrl, ByVal NewSize As GFTrackEditSettingsCtrl.NewSizeEnum)
        Dim ChnID As Long

        ChnID = Sender.ChannelID

        ' The steps run in order: the new size is stored, the rows are re-stacked, the resized
        ' channel's events are rebuilt, the container is repainted, and the scrollbar range is
        ' recomputed for the new total height.
        util_SetTrackSize(ChnID, NewSize)
        UpdateChannelsControls()

        Me.UpdateChannelEvents(ChnID)

        Me.GfControlContainer1.Refresh()

        frmTrackEditor_Resize(Nothing, Nothing)
    End Sub


#End Region

End Class
