' Drives the channel-properties tab of the main form. It copies the selected audio channel's
' volume, pan, mute, solo, record, voice-removal and effect state into the controls, and writes
' control edits back onto that channel. A selection arrives through ChannelSelected, which stores
' SelectedChannelID and calls UpdateChannelTab. Each audio channel's update events are subscribed
' when the channel is added and unsubscribed when it is removed, and the handlers refresh the tab
' only when the sender is the selected channel. Effect templates on disk are listed in a tree and
' can be saved from or applied to the selected channel, with an undo entry recorded before effects
' change.
Option Explicit On

Imports System.IO
Imports System.Windows.Forms
Imports AudioEngine
Imports GUIControls
Imports GUIControls.GUIControls_ColorScheme


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Toggles the video window by asking the track editor whether it is visible, then raising a
    ''' close or show message through the project. Nothing happens unless both a track editor and a
    ''' project exist.
    ''' </summary>
    Private Sub mnuVideoView_Video_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVideoView_Video.Click
        If TrackEditor IsNot Nothing AndAlso Project IsNot Nothing Then
            If TrackEditor.IsVideoVisible() Then
                Project.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VideoCloseWindow, Nothing)
            Else
                Project.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VideoShowWindow, Nothing)
            End If
        End If
    End Sub

    Private Sub ScaleToDPI()
        ' At 96 DPI the scale factor is treated as 1, so everything keeps its designed size. Sizes
        ' are scaled from their current values, so every call scales the label and images once
        ' more.
        If GUIControls.DPI.GetDpiX() = 96 Then Exit Sub

        lblPosition.Width = GUIControls.DPI.ScaleX(lblPosition.Width)
        lblPosition.Height = GUIControls.DPI.ScaleY(lblPosition.Height)

        'scale toolbar images
        For Each wOBJ As Object In mainBar.Items
            If TypeOf wOBJ Is ToolStripItem Then
                Dim wItem As ToolStripItem = DirectCast(wOBJ, ToolStripItem)
                If wItem.Image IsNot Nothing Then
                    ' The Bitmap(image, width, height) constructor draws the old image resized
                    ' into a new bitmap, and that copy replaces the item's image.
                    Dim wBmp As New Bitmap(wItem.Image, GUIControls.DPI.ScaleX(wItem.Image.Width), GUIControls.DPI.ScaleY(wItem.Image.Height))
                    wItem.Image = wBmp
                End If
            End If
        Next

        'scale menu images
        For Each wMenuOBJ As Object In MenuStrip1.Items
            If TypeOf wMenuOBJ Is ToolStripMenuItem Then
                Dim wMenu As ToolStripMenuItem = DirectCast(wMenuOBJ, ToolStripMenuItem)
                ' Only first-level drop-down items are visited. Images on top-level menu entries
                ' and on deeper submenus keep their size.
                For Each wSubOBJ As Object In wMenu.DropDownItems
                    If TypeOf wSubOBJ Is ToolStripMenuItem Then
                        Dim wSubItem As ToolStripMenuItem = DirectCast(wSubOBJ, ToolStripMenuItem)
                        If wSubItem.Image IsNot Nothing Then
                            Dim wBmp As New Bitmap(wSubItem.Image, GUIControls.DPI.ScaleX(wSubItem.Image.Width), GUIControls.DPI.ScaleY(wSubItem.Image.Height))
                            wSubItem.Image = wBmp
                        End If
                    End If
                Next
            End If
        Next

        'scale button image
        With btnRecReady
            If .Image IsNot Nothing Then
                Dim wBmp As New Bitmap(.Image, GUIControls.DPI.ScaleX(.Image.Width), GUIControls.DPI.ScaleY(.Image.Height))
                .Image = wBmp
            End If
        End With
    End Sub


    'Voice removal
    Private Sub TrkBarVoiceRemoval_Scroll()
        If Project Is Nothing Then Exit Sub
        Dim wChn As Object = Project.Channel(SelectedChannelID)
        If TypeOf wChn Is AudioChannel Then
            Dim wAudioChn As AudioChannel = DirectCast(wChn, AudioChannel)
            If wAudioChn.IsMusicChannel Then
                ' The track bar's 0 to 100 range maps to a 0.0 to 1.0 voice-removal amount, so 50
                ' becomes 0.5. Non-music channels are left untouched.
                wAudioChn.VoiceRemoval = TrkBarVoiceRemoval.Value / 100
            End If
        End If
    End Sub


    ''' <summary>
    ''' Refreshes every section of the tab from the audio channel with this ID. If there is no
    ''' project or no audio channel under that ID, for example after the selection was reset to -1,
    ''' the tab is blanked and disabled instead.
    ''' </summary>
    Public Sub UpdateChannelTab(ByVal ChannelID As Long)
        Dim wChn As AudioChannel = Nothing
        ' Project.AudioChannel is used here, so only audio channels ever fill the tab.
        If Project IsNot Nothing Then wChn = Project.AudioChannel(ChannelID) 'Update tab (properties, autmation settings, etc.)
        If wChn IsNot Nothing Then
            Panel_ChannelPropertes.Enabled = True 'Enables the channel properties tab
            UpdateChannelTab_Properties(wChn)
            UpdateChannelTab_Title(wChn)
            UpdateChannelTab_EffectSettings(wChn)
            EAM_UpdateQuickEffects_Panel(wChn)
            EAM_EQ_Setting(wChn)
            EAM_NoiseGate_Setting(wChn)
        Else ' No selected channel
            CtrlVolume.Value = -60
            lblChannelName.Text = ""
            Panel_ChannelPropertes.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Copies the channel's mixer state into the controls. Volume and pan are skipped while their
    ''' Allow flags are False, so a control being dragged is not overwritten by the refresh its own
    ''' change caused.
    ''' </summary>
    Private Sub UpdateChannelTab_Properties(ByVal wChn As AudioChannel)
        'update properties
        If AllowVolumeChange = True Then CtrlVolume.Value = wChn.Volume
        ' The dB label is written even when AllowVolumeChange is False, so it keeps showing the
        ' live value during a drag.
        lblVolumeValue.Text = Format(wChn.Volume, "#0.0 dB")
        ' Pan in the range -1 to 1 maps to track values 0 to 200. For example, -0.5 becomes 50, 0
        ' becomes 100 and 1 becomes 200. This is the inverse of TrkBarPan_Scroll.
        If AllowPanChange = True Then TrkBarPan.Value = CInt((wChn.Pan * 100) + 100)
        If wChn.Mute Then
            btnMute.BackColor = Color.Yellow
        Else
            btnMute.BackColor = Color.Transparent
        End If
        If wChn.Solo Then
            btnSolo.BackColor = Color.LimeGreen
        Else
            btnSolo.BackColor = Color.Transparent
        End If
        If wChn.Record Then
            btnRecReady.Tag = "enabled"
        Else
            ' The button's Tag carries the armed state as exactly "enabled" or an empty string, so
            ' these strings must stay as they are.
            btnRecReady.Tag = "" ' **DO NOT CHANGE**
        End If
        ' Music channels get voice removal but can never be record-armed. Other channels have
        ' voice removal disabled, with a tooltip saying why, and the record button is enabled only
        ' for Input-type channels.
        If wChn.IsMusicChannel Then
            TrkBarVoiceRemoval.Enabled = True
            ' Converts the 0.0 to 1.0 amount back to the track bar range, so 0.25 becomes 25.
            TrkBarVoiceRemoval.Value = CInt(wChn.VoiceRemoval * 100)
            ToolTip1.SetToolTip(lblVoiceRemoval, "")
            btnRecReady.Enabled = False
        Else
            btnRecReady.Enabled = If(wChn.Type = AudioChannel.AudioChannelType.Input, True, False)
            TrkBarVoiceRemoval.Enabled = False
            ToolTip1.SetToolTip(lblVoiceRemoval, "Only available for music channels")
        End If
    End Sub

    ''' <summary>
    ''' The effect check box and the active-view button appear only when the channel's engine FX
    ''' list holds at least one effect. The template tree stays enabled either way.
    ''' </summary>
    Private Sub UpdateChannelTab_EffectSettings(ByVal wChn As AudioChannel)
        'update effect list
        If wChn.AudioEngineChannel.FXList.Count > 0 Then
            fxCheck.Visible = True
            fxViewActive.Enabled = True
        Else
            fxCheck.Visible = False
            fxViewActive.Enabled = False
        End If
        FxTreeView.Enabled = True
    End Sub

    Private Sub UpdateChannelTab_Title(ByVal wChn As AudioChannel)
        lblChannelName.Text = wChn.ChannelName
    End Sub

    '-------Project events---------


    Private Sub ProjectChannelEvents_ChannelAdded(ByVal ChannelID As Long) Handles ProjectChannelEvents.ChannelAdded
        ' Attaches the form's handlers to the new channel's seven update events. Non-audio
        ' channels get none. ChannelRemoved detaches the same seven, so the two lists must be kept
        ' in step.
        Dim wOBJ As Object
        wOBJ = Project.Channel(ChannelID)

        'register events
        If TypeOf wOBJ Is AudioChannel Then
            Dim wAudioChn As AudioChannel = DirectCast(wOBJ, AudioChannel)
            AddHandler wAudioChn.UpdateALL, AddressOf Handler_UpdateALL
            AddHandler wAudioChn.UpdateAllAux, AddressOf Handler_UpdateAllAux
            AddHandler wAudioChn.UpdateAllInserts, AddressOf Handler_UpdateAllInserts
            AddHandler wAudioChn.UpdateAux, AddressOf Handler_UpdateAux
            AddHandler wAudioChn.UpdateInsert, AddressOf Handler_UpdateInsert
            AddHandler wAudioChn.UpdateProperties, AddressOf Handler_UpdateProperties
            AddHandler wAudioChn.UpdateTitleBar, AddressOf Handler_UpdateTitleBar
        End If

    End Sub

    ''' <summary>
    ''' Detaches the handlers attached in ChannelAdded. The tracks view is refreshed for every
    ''' removed channel, audio or not.
    ''' </summary>
    Private Sub ProjectChannelEvents_ChannelRemoved(ByVal ChannelObj As Object) Handles ProjectChannelEvents.ChannelRemoved
        'unregister events
        If TypeOf ChannelObj Is AudioChannel Then
            Dim wAudioChn As AudioChannel = DirectCast(ChannelObj, AudioChannel)
            RemoveHandler wAudioChn.UpdateALL, AddressOf Handler_UpdateALL
            RemoveHandler wAudioChn.UpdateAllAux, AddressOf Handler_UpdateAllAux
            RemoveHandler wAudioChn.UpdateAllInserts, AddressOf Handler_UpdateAllInserts
            RemoveHandler wAudioChn.UpdateAux, AddressOf Handler_UpdateAux
            RemoveHandler wAudioChn.UpdateInsert, AddressOf Handler_UpdateInsert
            RemoveHandler wAudioChn.UpdateProperties, AddressOf Handler_UpdateProperties
            RemoveHandler wAudioChn.UpdateTitleBar, AddressOf Handler_UpdateTitleBar

            ' -1 means nothing is selected, and btnSaveEffects checks for it. Resetting it stops
            ' later lookups by SelectedChannelID from reaching the removed channel.
            If SelectedChannelID = wAudioChn.ID Then SelectedChannelID = -1
        End If
        Project_UpdateTracksView(Me)
    End Sub

    Private Sub ProjectChannelEvents_ChannelSelected(ByVal ChannelID As Long) Handles ProjectChannelEvents.ChannelSelected
        ' Selecting the already selected channel again skips the refresh entirely.
        If SelectedChannelID = ChannelID Then Exit Sub
        SelectedChannelID = ChannelID
        'Update form
        UpdateChannelTab(ChannelID)
    End Sub

    Private Sub Handler_UpdateAux(ByVal Sender As Object, ByVal ID As Object)
    End Sub
    Private Sub Handler_UpdateInsert(ByVal Sender As Object, ByVal ID As Object)
    End Sub
    Private Sub Handler_UpdateAllAux(ByVal Sender As Object)
    End Sub
    ''' <summary>
    ''' Insert changes rebuild only the effects section, and only for the selected channel. Events
    ''' from other channels are ignored.
    ''' </summary>
    Private Sub Handler_UpdateAllInserts(ByVal Sender As Object)
        If TypeOf Sender Is AudioChannel Then
            Dim AudioChn As AudioChannel = DirectCast(Sender, AudioChannel)
            Dim ID As Long = AudioChn.ID
            If ID = SelectedChannelID Then
                UpdateChannelTab_EffectSettings(AudioChn)
            End If
        End If
    End Sub
    ''' <summary>
    ''' A property change on the selected channel rebuilds the whole tab. This is the refresh that
    ''' the AllowVolumeChange and AllowPanChange guards protect against.
    ''' </summary>
    Private Sub Handler_UpdateProperties(ByVal Sender As Object)
        If TypeOf Sender Is AudioChannel Then
            Dim ID As Long = DirectCast(Sender, AudioChannel).ID
            If ID = SelectedChannelID Then
                UpdateChannelTab(ID)
            End If
        End If
    End Sub
    Private Sub Handler_UpdateAutomatedProperties(ByVal Sender As Object)
    End Sub
    Private Sub Handler_UpdateALL(ByVal Sender As Object)
    End Sub
    ''' <summary>
    ''' A title change also rebuilds the whole tab, not only the name label.
    ''' </summary>
    Private Sub Handler_UpdateTitleBar(ByVal Sender As Object)
        If TypeOf Sender Is AudioChannel Then
            Dim ID As Long = DirectCast(Sender, AudioChannel).ID
            If ID = SelectedChannelID Then
                UpdateChannelTab(ID)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the template tree from every .xml file under the templates path. A file is kept
    ''' when its path relative to the root contains every space-separated filter word, compared
    ''' without regard to case. Folders become branch nodes and files become leaves. The return
    ''' value is the summed item height of all nodes added, folders and files alike. For example,
    ''' the filter "reverb vocal" keeps Vocals\Reverb hall.xml but drops Drums\Reverb.xml.
    ''' </summary>
    Private Function UpdateEffectsTreeView(ByVal Filter As String) As Integer

        Dim wNodeCount As Integer = 0
        Dim wGetF As New GetFilesClass()
        wGetF.GetFiles(Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath, False), "*.xml")
        Dim wFileList As New List(Of String)
        Dim wDirList As New List(Of PathList_Struct)
        Dim wCountFilter As Integer
        Dim wRootDirectory As String

        Dim wFilterA() As String

        FxTreeView.Nodes.Clear()
        FxTreeView.BeginUpdate()
        Dim wh As Integer

        'get filtered file list
        Dim wFilter As String = Trim(Filter)
        wFilterA = Split(Filter, " ")
        ' The root gets a trailing separator so that stripping it from a full path leaves a
        ' relative path with no leading separator.
        wRootDirectory = Replace(Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath & "\", False), "\", Path.DirectorySeparatorChar)

        For Each wFullPath As String In wGetF.FilesResult
            Dim wFilter_OK As Boolean = True
            If wFilter <> "" Then
                ' Filter words are matched against the relative path only, so the names of folders
                ' above the root cannot satisfy the filter.
                Dim wRelPath As String = Replace(wFullPath, wRootDirectory, "")
                For wCountFilter = 0 To wFilterA.Length - 1
                    ' InStr returns 0 when a word is absent, and one missing word rejects the
                    ' file. All words must therefore match.
                    If InStr(wRelPath, wFilterA(wCountFilter), CompareMethod.Text) = 0 Then
                        wFilter_OK = False
                        Exit For
                    End If
                Next
            End If
            If wFilter_OK Then wFileList.Add(wFullPath)
        Next


        'generate treeview
        '-----------------
        Dim wPath As String = ""
        ' wPath and wNodes remember the last folder used and its node collection. Consecutive
        ' files in the same folder skip the folder search.
        Dim wNodes As TreeNodeCollection = FxTreeView.Nodes

        'add root directory
        '------------------
        wDirList.Add(New PathList_Struct("", FxTreeView.Nodes))


        For Each wFullPath As String In wFileList
            ' Produces the folder relative to the root, using "\" as separator. For example, with
            ' root C:\T\ and file C:\T\Dyn\Comp\a.xml, this yields "Dyn\Comp".
            Dim wFilePath As String = Replace(Replace(Path.GetDirectoryName(wFullPath), wRootDirectory, "", , , CompareMethod.Text), Path.DirectorySeparatorChar, "\")
            ' For files directly in the root, GetDirectoryName has no trailing separator, so the
            ' Replace above would not empty it. They are forced to "" so they land in the root
            ' entry.
            If StrComp(Path.GetDirectoryName(wFullPath) + Path.DirectorySeparatorChar, wRootDirectory, CompareMethod.Text) = 0 Then wFilePath = ""

            If wPath <> wFilePath Then

                'Serch the direcory
                Dim wFound As Boolean = False
                ' Checks whether this folder already has a node, comparing paths without regard to
                ' case.
                For Each wStruct As PathList_Struct In wDirList
                    If StrComp(wStruct.Path, wFilePath, CompareMethod.Text) = 0 Then
                        wPath = wStruct.Path
                        wNodes = wStruct.NodesOBJ
                        wFound = True
                        Exit For
                    End If
                Next

                'if not found, add missing directories
                If Not wFound Then

                    ' Walks the folder path prefix by prefix from the top. For example, "Dyn\Comp"
                    ' is checked as "Dyn" and then "Dyn\Comp". Entry 0 is always the root added
                    ' above.
                    Dim wFolder() As String = Split(wFilePath, "\")
                    Dim wFolderCount As Integer
                    Dim wFullDir$
                    Dim wFolderCount_end As Integer

                    'search top level directory
                    Dim wStruct As PathList_Struct = wDirList(0)
                    Dim wPathNodes As TreeNodeCollection = wStruct.NodesOBJ
                    wFullDir = wFolder(0)

                    'scan folders list and find not defined folders
                    For wFolderCount = 0 To wFolder.GetUpperBound(0)
                        If wFolderCount > 0 Then wFullDir &= "\" & wFolder(wFolderCount)

                        wFound = False
                        'Search complete path
                        For Each wStruct2 As PathList_Struct In wDirList
                            If StrComp(wStruct2.Path, wFullDir, CompareMethod.Text) = 0 Then
                                wPathNodes = wStruct2.NodesOBJ
                                wFound = True
                                Exit For
                            End If
                        Next

                        If Not wFound Then
                            ' Creates every remaining level in one pass, registering each new node
                            ' under its cumulative path. For example, if only "Dyn" exists and the
                            ' path is Dyn\Comp\Multi, this creates Comp (Dyn\Comp) and then Multi
                            ' (Dyn\Comp\Multi).
                            For wFolderCount_end = wFolderCount To wFolder.GetUpperBound(0)
                                Dim newNode As TreeNode = wPathNodes.Add(wFolder(wFolderCount_end))
                                wDirList.Add(New PathList_Struct(wFullDir, newNode.Nodes))
                                wPathNodes = newNode.Nodes
                                wNodeCount += 1
                                If wFolderCount_end < wFolder.GetUpperBound(0) Then wFullDir &= "\" & wFolder(wFolderCount_end + 1)
                                wh += FxTreeView.ItemHeight
                            Next
                            ' The deepest new folder becomes the insertion target and the cached
                            ' path. The outer loop stops because all remaining levels now exist.
                            wNodes = wPathNodes
                            wPath = wFullDir
                            Exit For

                        End If

                    Next


                End If
            End If

            'Add file to treeview
            Dim wFileNode As TreeNode = wNodes.Add(Path.GetFileNameWithoutExtension(wFullPath))
            ' Only file nodes carry a Tag, the full file path. pvGetSelectedEffect and
            ' FxTreeView_DoubleClick rely on a missing Tag to recognise folder nodes.
            wFileNode.Tag = wFullPath
            wFileNode.ImageIndex = 2
            wFileNode.SelectedImageIndex = 3
            wNodeCount += 1
            wh += FxTreeView.ItemHeight

        Next
        FxTreeView.EndUpdate()

        ' Callers can use this total to size the tree so every node is visible without scrolling.
        Return wh

    End Function

    ''' <summary>
    ''' Suggests a save path relative to the templates folder, or returns "" when nothing is
    ''' selected. For a file node with Tag &lt;root&gt;\Dyn\Comp.xml, it returns "Dyn\Comp". For a
    ''' folder node, it joins node texts from the top, such as "Dyn\Sub\", with a trailing
    ''' backslash.
    ''' </summary>
    Private Function pvGetSelectedEffect() As String
        If FxTreeView.SelectedNode Is Nothing Then Return ""
        With FxTreeView.SelectedNode
            If .Tag IsNot Nothing Then
                Dim wPath As String = CStr(.Tag)
                wPath = Replace(wPath, Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath, False) & "\", "", , , CompareMethod.Text)
                Return Path.GetDirectoryName(wPath) & "\" & Path.GetFileNameWithoutExtension(wPath)
            Else
                Dim wNodePath As String
                Dim wnode As TreeNode = FxTreeView.SelectedNode
                Do
                    ' Prepends each ancestor's text while climbing to the top-level node.
                    wNodePath = wnode.Text & "\" & wNodePath
                    wnode = wnode.Parent
                Loop Until wnode Is Nothing
                Return wNodePath
            End If
        End With
    End Function

    ''' <summary>
    ''' Saves the selected channel's effects as a template. The path is entered relative to the
    ''' templates folder and prefilled from the tree selection. It is resolved to an absolute path
    ''' and split into folder and name for EffectTemplateClass. On success, the tree is rebuilt with
    ''' no filter.
    ''' </summary>
    Private Sub btnSaveEffects_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnSaveEffects.Click
        If Project Is Nothing Then Exit Sub

        'save effect settings into a template
        '------------------------------------
        If SelectedChannelID = -1 Then Exit Sub
        Dim wChn As Object = Project.Channel(SelectedChannelID)
        If Not TypeOf wChn Is AudioChannel Then Exit Sub

        'input the path
        Dim wTemplatePath As String = InputBox("Save path", "Save effects settings",
                                                   pvGetSelectedEffect())
        ' InputBox returns "" on Cancel as well as on empty input, so both abort.
        If wTemplatePath = "" Then Exit Sub


        Dim wName As String
        Dim wPath As String
        Dim wFullPath As String = Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath & "\" & wTemplatePath, False)
        ' Forward slashes become backslashes, so an entry like "Dyn/Comp" is saved in the Dyn
        ' subfolder.
        wFullPath = Replace(wFullPath, "/", "\", , , CompareMethod.Binary)

        'find filename into a folder
        wPath = Path.GetDirectoryName(wFullPath)
        wName = Path.GetFileNameWithoutExtension(wFullPath)
        ' A path ending in a separator has no file name. For example, the unchanged folder
        ' suggestion "Dyn\" saves nothing.
        If wName = "" Then Exit Sub

        'save the template
        Dim wTemplate As New EffectTemplateClass
        wTemplate.Path = wPath
        wTemplate.Name = wName
        ' A False result from SaveChannelEffects is reported to the user and leaves the tree
        ' unchanged.
        If wTemplate.SaveChannelEffects(DirectCast(wChn, AudioChannel)) Then

            'update the treeview
            UpdateEffectsTreeView("")
        Else
            MsgBox("Error saving file", MsgBoxStyle.Exclamation, "Save Effects")
        End If


    End Sub

    Private Sub btnLockFX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnLockFX.Click
        If Project Is Nothing Then Exit Sub


    End Sub

    '*** CtrlVolume ***

    Private Sub CtrlVolume_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles CtrlVolume.MouseUp
        'reset volume
        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
        ' A right-click resets the volume to 0, which the label shows as 0.0 dB. An undo state is
        ' saved before the value changes.
        If Project Is Nothing Then Exit Sub
        Dim wChn As Object = Project.Channel(SelectedChannelID)
        If TypeOf wChn Is AudioChannel Then
            With DirectCast(wChn, AudioChannel)
                .SaveUndoState("Volume change", UndoStateTypeENUM.SignalSettings, UndoState.Audio_Channel_MixerSubSectionENUM.Volume, 0, False)
                .Volume = 0
            End With
        End If
    End Sub

    Private Sub CtrlVolume_ValueChanging(ByVal Sender As Object, ByVal NewValue As Double) Handles CtrlVolume.ValueChanging
        'new value
        If Project Is Nothing Then Exit Sub
        Dim wChn As Object = Project.Channel(SelectedChannelID)
        If TypeOf wChn Is AudioChannel Then
            With DirectCast(wChn, AudioChannel)
                ' The undo state is saved before the new value is written, so it captures the old
                ' volume. It is saved on every ValueChanging call during a drag.
                .SaveUndoState("Volume change", UndoStateTypeENUM.SignalSettings, UndoState.Audio_Channel_MixerSubSectionENUM.Volume, 0, False)
                ' AllowVolumeChange is False only while the channel is written. Any refresh
                ' triggered by the write leaves the control alone, and the flag is restored right
                ' after.
                AllowVolumeChange = False
                .Volume = NewValue
                AllowVolumeChange = True
            End With
        End If
    End Sub


    '*** panning ***

    Private Sub TrkBarPan_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TrkBarPan.MouseUp
        ' A right-click recentres the pan to 0 after saving an undo state.
        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
        If Project Is Nothing Then Exit Sub
        'reset pan
        Dim wChn As Object = Project.Channel(SelectedChannelID)
        If TypeOf wChn Is AudioChannel Then
            With DirectCast(wChn, AudioChannel)
                .SaveUndoState("Pan change", UndoStateTypeENUM.SignalSettings, UndoState.Audio_Channel_MixerSubSectionENUM.Pan, 0, False)
                .Pan = 0
            End With
        End If
    End Sub

    Private Sub TrkBarPan_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles TrkBarPan.Scroll
        'new value
        If Project Is Nothing Then Exit Sub
        Dim wChn As Object = Project.Channel(SelectedChannelID)
        If TypeOf wChn Is AudioChannel Then
            With DirectCast(wChn, AudioChannel)
                .SaveUndoState("Pan change", UndoStateTypeENUM.SignalSettings, UndoState.Audio_Channel_MixerSubSectionENUM.Pan, 0, False)
                AllowPanChange = False
                ' Maps the 0 to 200 track value back to pan. For example, 0 becomes -1, 100
                ' becomes 0 and 150 becomes 0.5.
                .Pan = (TrkBarPan.Value - 100) / 100
                AllowPanChange = True
            End With
        End If
    End Sub


    Private Sub btnMute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnMute.Click
        If Project Is Nothing Then Exit Sub
        Dim wChn As Object = Project.Channel(SelectedChannelID)
        If TypeOf wChn Is AudioChannel Then
            With DirectCast(wChn, AudioChannel)
                ' Only the channel flag is toggled here. The button colour follows when the tab is
                ' refreshed from the channel.
                .Mute = Not .Mute
            End With
        End If
    End Sub

    Private Sub btnSolo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnSolo.Click
        If Project Is Nothing Then Exit Sub
        Dim wChn As Object = Project.Channel(SelectedChannelID)
        If TypeOf wChn Is AudioChannel Then
            With DirectCast(wChn, AudioChannel)
                .Solo = Not .Solo
            End With
        End If
    End Sub

    Private Sub lblChannelName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles lblChannelName.Click
        If Project Is Nothing Then Exit Sub
        Dim wChn As Object = Project.Channel(SelectedChannelID)
        If TypeOf wChn Is AudioChannel Then
            With DirectCast(wChn, AudioChannel)
                ' A single click on the name label is forwarded to the channel as its title-bar
                ' double-click action.
                .TitleBarDoubleClick()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Handles a project-level refresh request, acting on it only when the request names the
    ''' selected channel.
    ''' </summary>
    Private Sub Project_UpdateChannelPropertiesTab(ByVal sender As Object,
                                                   ByVal ChannelID As Long) Handles Project.UpdateChannelPropertiesTab
        If Project Is Nothing Then Exit Sub
        If SelectedChannelID = ChannelID Then
            UpdateChannelTab(SelectedChannelID)
        End If
    End Sub


    '*** effects treeview ***

    Private Sub FxTreeView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles FxTreeView.DoubleClick
        'apply effect
        If Project Is Nothing Then Exit Sub
        ' Folder nodes have no Tag and are ignored, as are double-clicks while FxAllowSelect is
        ' False.
        If FxAllowSelect = False Then Exit Sub
        If FxTreeView.SelectedNode IsNot Nothing Then
            If FxTreeView.SelectedNode.Tag IsNot Nothing Then
                Dim wChn As Object = Project.Channel(SelectedChannelID)
                If TypeOf wChn Is AudioChannel Then
                    'save undo information
                    '---------------------
                    Dim wUndo As New UndoClass("Change effect settings",
                                               SelectedChannelID,
                                               UndoState.UndoStateTypeENUM.FxList, 0)
                    ' The undo entry captures the channel's effect list before the template loads,
                    ' so undo restores the earlier chain. The entry is added even if loading then
                    ' fails.
                    Dim wUndoState As New UndoState.FxListPlusVSTData
                    wUndoState.ChannelID = SelectedChannelID
                    wUndoState.UndoFolder = Project.Paths.UndoPath
                    wUndoState.UndoType = UndoState.UndoStateTypeENUM.FxList
                    wUndoState.SaveState(Project, SelectedChannelID)
                    wUndo.States.Add(wUndoState)
                    Project.Undo.AddUndo(wUndo)

                    ' The file node's Tag, its full path, identifies the template to load.
                    Dim wFx As EffectTemplateClass = EffectTemplateList.GetEffectOBJ(CStr(FxTreeView.SelectedNode.Tag))
                    If Not wFx.LoadChannelEffects(Project, SelectedChannelID) Then
                        MsgBox("Error loading effects", MsgBoxStyle.OkOnly, "Easy audio mixer")
                    End If
                    ' The tab is refreshed whether or not loading succeeded.
                    UpdateChannelTab(SelectedChannelID)
                End If
            End If
        End If
    End Sub


    '*** Handlers for multiband effect panels
    Private Sub GfEffectPanel1_ButtonClicked(ByVal Sender As GFEffectPanel, ByVal Index As Integer) _
    Handles GfEffectPanel1.ButtonClicked, GfEffectPanel2.ButtonClicked, GfEffectPanel3.ButtonClicked, _
            GfEffectPanel4.ButtonClicked, GfEffectPanel5.ButtonClicked, GfEffectPanel6.ButtonClicked
        ' One handler serves all six panels. Each panel's Tag names its effect, and that name
        ' builds both the effect key and the preset folder.
        If Project Is Nothing Then Exit Sub

        Dim wChn As Object = Project.Channel(SelectedChannelID)
        If TypeOf wChn Is AudioChannel Then
            'save undo information
            '---------------------
            Dim wUndo As New UndoClass("Change effect settings",
                                       SelectedChannelID,
                                       UndoState.UndoStateTypeENUM.FxList, 0)
            ' The effect list is saved for undo before any button action, including removal.
            Dim wUndoState As New UndoState.FxListPlusVSTData
            wUndoState.ChannelID = SelectedChannelID
            wUndoState.UndoFolder = Project.Paths.UndoPath
            wUndoState.UndoType = UndoState.UndoStateTypeENUM.FxList
            wUndoState.SaveState(Project, SelectedChannelID)
            wUndo.States.Add(wUndoState)
            Project.Undo.AddUndo(wUndo)

            Dim wAudioChn As AudioChannel = DirectCast(wChn, AudioChannel)
            ' Button index 4 removes the effect and clears the panel's selection. Index 3 only shows
            ' the effect's window (ShowWindowOnly). Every other index loads preset file Index+1: for
            ' example, index 0 loads "g.f. <Tag>\1.preset".
            If Index = 4 Then
                'remove effect
                wAudioChn.Util_RemoveVSTofType("gf:" + Sender.Tag)
                ' -1 clears the panel's button selection after the effect is removed.
                Sender.SelectedButtonIndex = -1
            Else
                'set effect
                Dim ShowWindowOnly As Boolean = False
                If Index = 3 Then ShowWindowOnly = True
                Dim wPath As String = Util.GetAbsolutePath(GlobalSettings.EAM_QuickEffectPresetsPATH, False)
                ' For example, Tag "Compressor" with Index 2 gives <presets>\g.f.
                ' Compressor\3.preset.
                wPath += "\g.f. " + Sender.Tag + "\" + CStr(Index + 1) + ".preset"
                If Not EffectTemplateClass.EAM_LoadSingleEffect(Project, SelectedChannelID, "gf\" + Sender.Tag, wPath, ShowWindowOnly, Me) Then
                    MsgBox("Error loading effect", MsgBoxStyle.OkOnly, "Easy audio mixer")
                End If
            End If
        End If

        ' Focus is moved off the clicked button, and any exception from Focus is swallowed so the
        ' click never fails on it.
        Try
            PanelEamEffects.Focus()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Checks the Graphic EQ radio button whose preset matches the channel's current EQ program.
    ''' Each button's Tag names a preset file, and the first that ComparePrograms reports as Equal,
    ''' with 0.1 passed as tolerance, is checked. EQButton7 is used when nothing matches, and
    ''' EQButton1 when the channel has no Graphic EQ.
    ''' </summary>
    Private Sub EAM_EQ_Setting(ByVal wChn As AudioChannel)
        If Project Is Nothing Then Exit Sub

        'Set radio buttons for Graphic EQ
        Dim wPath2 As String = Util.GetAbsolutePath(GlobalSettings.EAM_QuickEffectPresetsPATH, False)
        Dim wName As String = "gf:Graphic EQ"
        Dim wFX As AudioEngine.VSTFx = wChn.util_GetVSTByName(wName)
        If wFX IsNot Nothing Then
            Dim wIfCheked As Boolean = False
            ' Every control in PanelEQButtons must be a RadioButton, because the loop variable is
            ' typed as one.
            For Each wEq_Button As RadioButton In PanelEQButtons.Controls
                Dim wPath As String = wPath2
                wPath += "\g.f. Graphic EQ\" + wEq_Button.Tag
                ' Buttons with an empty Tag, or a Tag containing ":", are never compared and so
                ' can only be chosen by the fallbacks below.
                If wEq_Button.Tag <> "" AndAlso Not CStr(wEq_Button.Tag).Contains(":") _
                AndAlso wFX.ComparePrograms(wPath, 0.1) = AudioEngine.VSTFx.ComparePrograms_Result.Equal Then
                    wEq_Button.Checked = True
                    wIfCheked = True
                    Exit For
                End If
            Next
            If Not wIfCheked Then
                EQButton7.Checked = True
            End If
        Else
            EQButton1.Checked = True
        End If

    End Sub

End Class
