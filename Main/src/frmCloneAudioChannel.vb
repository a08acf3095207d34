''' <summary>
''' Dialog that clones an audio channel of the project; the caller sets Project and SrcChannelID
''' before showing it. When the form is shown it rejects a zero ID and puts the source channel's
''' name in the title. OK stalls the engine and creates a new channel of the same kind. It then
''' records an undo entry and copies whichever aspects are checked. Finally it places the clone
''' right after the source in the channel order and resumes the engine.
''' </summary>
Public Class frmCloneAudioChannel
    Public Project As ProjectClass
    Public SrcChannelID As Long


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim one_checked As Boolean = False
        ' OK does nothing, and the dialog stays open, unless at least one checkbox directly on the
        ' form is checked.
        For Each ctrl As Control In Me.Controls
            If TypeOf ctrl Is CheckBox AndAlso CType(ctrl, CheckBox).Checked Then
                one_checked = True
                Exit For
            End If
        Next
        If Not one_checked Then Exit Sub

        Dim new_chid As Long
        Dim engineres As ProjectClass.StallEngineResult
        ' The engine stays stalled while the channel is created and filled, and it is resumed with
        ' the same result near the end.
        Project.StallEngine(engineres)
        ' The new channel's kind follows the source's kind, and an input channel becomes a music
        ' track or an audio track depending on IsMusicChannel.
        Select Case Project.AudioChannel(SrcChannelID).Type
            Case AudioChannel.AudioChannelType.Aux
                new_chid = Project.Edit.Track.AddNewAuxiliar()

            Case AudioChannel.AudioChannelType.Input
                If Project.AudioChannel(SrcChannelID).IsMusicChannel Then
                    new_chid = Project.Edit.Track.AddNewMusicTrack()
                Else
                    new_chid = Project.Edit.Track.AddNewAudioTrack()
                End If

            Case AudioChannel.AudioChannelType.SubGroup
                new_chid = Project.Edit.Track.AddNewSubGroup()

        End Select

        With Project.AudioChannel(new_chid)
            '//Create undo
            Dim uUndo As New UndoClass("clone channel", new_chid, UndoState.UndoStateTypeENUM.Track, 0)
            Dim uTrack As New UndoState.ChannelAdded
            uTrack.ChannelID = new_chid
            uTrack.UndoType = UndoState.UndoStateTypeENUM.Track
            uTrack.SaveState(Project, new_chid)
            uUndo.States.Add(uTrack)
            Project.Undo.AddUndo(uUndo)


            If chkProperties.Checked Then Project.Util.CopyChannelProperties(Project.AudioChannel(SrcChannelID), Project.AudioChannel(new_chid))
            If chkInserts.Checked Then
                ' Inserts are copied by saving the source's FX into a cloneChannel subfolder of
                ' the temp path and loading them into the new channel.
                Dim tmp_folder As String = Project.Paths.GetTempPath()
                If tmp_folder = "" Then
                    MsgBox("Error copying inserts. Can't create temp folder", vbExclamation)
                Else
                    tmp_folder &= "\cloneChannel"
                    If Not Project.Util.SaveChannelFX(SrcChannelID, tmp_folder) OrElse Not Project.Util.LoadChannelFX(new_chid, tmp_folder) Then MsgBox("Error copying inserts")
                End If
            End If
            If chkEvents.Checked Then Project.Util.CopyChannelEvents(SrcChannelID, new_chid)
            If chkAutomation.Checked Then Project.Util.CopyChannelAutomation(SrcChannelID, new_chid)
            If chkSends.Checked Then Project.Util.CopyChannelSends(SrcChannelID, new_chid)

            Dim new_order As List(Of Long) = New List(Of Long)
            Dim InsertCloneNext As Boolean = False
            ' The clone is added while handling the entry after the source, so with entries 3, 5,
            ' 7 and source 5, new_order becomes 3, 5, new, 7.
            For q = 0 To Project.ChannelsOrder.Count - 2 'from 0 to the last minus 1 (ignore last channelm that is master)
                If InsertCloneNext Then
                    new_order.Add(new_chid)
                    InsertCloneNext = False
                End If
                If Project.ChannelsOrder(q) = SrcChannelID Then
                    InsertCloneNext = True
                End If
                new_order.Add(Project.ChannelsOrder(q))
            Next

            .RaiseEvent_UpdateAllInserts()

            ' When the source is the last entry the loop visits, the clone never gets placed, so
            ' the order is left as it is.
            If Not Project.ChannelsOrder(Project.ChannelsOrder.Count - 2) = SrcChannelID Then Project.ChannelsOrder = new_order


            Project.RaiseEvent_UpdateTracksView(Me)
            Project.RaiseEvent_UpdateEventsView(Me, new_chid)

        End With

        Project.ResumeEngine(engineres)

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmCloneAudioChannel_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' A channel ID of 0 counts as invalid, so the form closes without reading any channel.
        If SrcChannelID = 0 Then
            MsgBox("Invalid Channel ID")
            Me.Close()
            Return
        End If
        With Project.AudioChannel(SrcChannelID)
            Me.Text = "Clone [" & .ChannelName & "]"
        End With
    End Sub
End Class
